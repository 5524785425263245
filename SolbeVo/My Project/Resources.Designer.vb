Namespace My.Resources

    ''' <summary>
    ''' The images in Resources.resx, read through the embedded SolbeVo.Resources.resources.
    ''' </summary>
    Friend Module Resources

        Private m_resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If m_resourceManager Is Nothing Then
                    m_resourceManager = New Global.System.Resources.ResourceManager("SolbeVo.Resources", GetType(Resources).Assembly)
                End If
                Return m_resourceManager
            End Get
        End Property

        Friend ReadOnly Property SwissCross As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SwissCross"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Field_Debtor_Receipt As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Field_Debtor_Receipt"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Field_Amount_Receipt As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Field_Amount_Receipt"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Field_Amount_Payment As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Field_Amount_Payment"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Field_Debtor_Payment As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Field_Debtor_Payment"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Scissor_Top As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Scissor_Top"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Scissor_Middle As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Scissor_Middle"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
