Imports SolbeLia.Library.Cad
Imports SolbeLia.EnterpriseLibrary.Services
Imports SolbeLia.EnterpriseLibrary.WorkgroupManagement.Users.Javascript
Imports SolbeLia.EnterpriseLibrary.WorkgroupManagement.Users.Javascript.Objects
Imports SolbeLia.EnterpriseLibrary.Integration.Velocity
Imports SolbeLia.EnterpriseLibrary.Integration.Velocity.Objects
Imports SolbeLia.EnterpriseLibrary.HtmlForms
Imports SolbeLia.ObveVik.Services

Namespace SolbeLia.ObveVik
    Partial Public Class NotificationsPresenter
        Inherits SolbeLia.Library.PresenterBase

    End Class
End Namespace
