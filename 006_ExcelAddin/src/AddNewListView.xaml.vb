Partial Public Class AddNewListViewControl

End Class
