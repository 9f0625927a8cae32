Imports System.Drawing

Namespace My.Resources

    ''' <summary>
    ''' The ribbon's icons, embedded from Resources\*.png (blank 32x32 placeholders).
    ''' </summary>
    Friend Module Resources

        Private Function GetImage(name As String) As Bitmap
            Using stream = GetType(Resources).Assembly.GetManifestResourceStream("ExcelAddin." & name & ".png"),
                  image As New Bitmap(stream)
                Return New Bitmap(image)
            End Using
        End Function

        Friend ReadOnly Property copy_address_32x32() As Bitmap
            Get
                Return GetImage("copy_address_32x32")
            End Get
        End Property

        Friend ReadOnly Property copy_control_32x32() As Bitmap
            Get
                Return GetImage("copy_control_32x32")
            End Get
        End Property

        Friend ReadOnly Property copy_extension_32x32() As Bitmap
            Get
                Return GetImage("copy_extension_32x32")
            End Get
        End Property

        Friend ReadOnly Property create_new_sw_page_32x32() As Bitmap
            Get
                Return GetImage("create_new_sw_page_32x32")
            End Get
        End Property

        Friend ReadOnly Property go_first_page_32x32() As Bitmap
            Get
                Return GetImage("go_first_page_32x32")
            End Get
        End Property

        Friend ReadOnly Property go_solidworks_32x32() As Bitmap
            Get
                Return GetImage("go_solidworks_32x32")
            End Get
        End Property

        Friend ReadOnly Property help_32x32() As Bitmap
            Get
                Return GetImage("help_32x32")
            End Get
        End Property

        Friend ReadOnly Property new_menu_32x32() As Bitmap
            Get
                Return GetImage("new_menu_32x32")
            End Get
        End Property

        Friend ReadOnly Property run_32x32() As Bitmap
            Get
                Return GetImage("run_32x32")
            End Get
        End Property

        Friend ReadOnly Property run_sel_rows_32x32() As Bitmap
            Get
                Return GetImage("run_sel_rows_32x32")
            End Get
        End Property

        Friend ReadOnly Property solidworks_link_32x32() As Bitmap
            Get
                Return GetImage("solidworks_link_32x32")
            End Get
        End Property

        Friend ReadOnly Property submit_32x32() As Bitmap
            Get
                Return GetImage("submit_32x32")
            End Get
        End Property

    End Module

End Namespace
