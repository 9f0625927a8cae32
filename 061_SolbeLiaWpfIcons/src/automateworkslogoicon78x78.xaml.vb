Partial Public Class AutomateWorksLogoIcon78x78

End Class
