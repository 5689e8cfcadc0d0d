Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Uyari1() As String
            Get
                Return ResourceManager.GetString("Uyari1")
            End Get
        End Property

        Friend ReadOnly Property Uyari2() As String
            Get
                Return ResourceManager.GetString("Uyari2")
            End Get
        End Property

        Friend ReadOnly Property Uyari3() As String
            Get
                Return ResourceManager.GetString("Uyari3")
            End Get
        End Property

        Friend ReadOnly Property Uyari4() As String
            Get
                Return ResourceManager.GetString("Uyari4")
            End Get
        End Property

        Friend ReadOnly Property Uyari5() As String
            Get
                Return ResourceManager.GetString("Uyari5")
            End Get
        End Property

        Friend ReadOnly Property Uyari6() As String
            Get
                Return ResourceManager.GetString("Uyari6")
            End Get
        End Property

        Friend ReadOnly Property Uyari7() As String
            Get
                Return ResourceManager.GetString("Uyari7")
            End Get
        End Property

        Friend ReadOnly Property Uyari8() As String
            Get
                Return ResourceManager.GetString("Uyari8")
            End Get
        End Property

        Friend ReadOnly Property Uyari9() As String
            Get
                Return ResourceManager.GetString("Uyari9")
            End Get
        End Property

        Friend ReadOnly Property Uyari10() As String
            Get
                Return ResourceManager.GetString("Uyari10")
            End Get
        End Property

        Friend ReadOnly Property Uyari11() As String
            Get
                Return ResourceManager.GetString("Uyari11")
            End Get
        End Property

        Friend ReadOnly Property artsoft() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("artsoft"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property artsoftoff() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("artsoftoff"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property android() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("android"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property androidof() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("androidof"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
