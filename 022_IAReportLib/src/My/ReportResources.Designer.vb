Namespace My.Resources

    ''' <summary>The add-in's strings and the licence library's public key (ReportResources.resx).</summary>
    Friend Module ReportResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("IAReportLib.ReportResources", GetType(ReportResources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property SliceMemberNavigation() As String
            Get
                Return ResourceManager.GetString("SliceMemberNavigation")
            End Get
        End Property

        Friend ReadOnly Property SliceNavigationNoSliceSelected() As String
            Get
                Return ResourceManager.GetString("SliceNavigationNoSliceSelected")
            End Get
        End Property

        Friend ReadOnly Property SliceNavigationNoChild() As String
            Get
                Return ResourceManager.GetString("SliceNavigationNoChild")
            End Get
        End Property

        Friend ReadOnly Property SliceNavigationNoParent() As String
            Get
                Return ResourceManager.GetString("SliceNavigationNoParent")
            End Get
        End Property

        Friend ReadOnly Property CyraliaBIPublicKey() As Byte()
            Get
                Return CType(ResourceManager.GetObject("CyraliaBIPublicKey"), Byte())
            End Get
        End Property

    End Module

End Namespace
