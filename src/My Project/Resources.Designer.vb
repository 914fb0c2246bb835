' Strongly typed access to My Project/Resources.resx (the ribbon XML and the button icons), in the Module
' form that VB's resource designer writes, so that they resolve as My.Resources.X.
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FenmeRa.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Ribbon() As String
            Get
                Return ResourceManager.GetString("Ribbon")
            End Get
        End Property

        Friend ReadOnly Property AddInSaveAsPDF() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInSaveAsPDF"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInSign() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInSign"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInSignAndTimestamp() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInSignAndTimestamp"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInTimestamp() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInTimestamp"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInCertify() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInCertify"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInCertifyAndTimestamp() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInCertifyAndTimestamp"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInSettings() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInSettings"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInProfiles() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInProfiles"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AddInAbout() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AddInAbout"), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module

End Namespace
