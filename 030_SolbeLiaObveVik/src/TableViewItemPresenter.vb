''' <summary>
''' Empty public class that declares no members of its own.
''' </summary>
Public Class TableViewItemPresenter


End Class
