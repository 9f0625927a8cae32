Imports System.Activities
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik.Activities

End Namespace
