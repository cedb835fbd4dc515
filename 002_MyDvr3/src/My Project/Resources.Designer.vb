Namespace My.Resources

    ' The builders tables' structure (std), default rows (dflsys) and dictionary rows (dfldicsys), in
    ' the line format MyDBMnt reads.
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MyDvr3.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property std() As Byte()
            Get
                Return CType(ResourceManager.GetObject("std"), Byte())
            End Get
        End Property

        Friend ReadOnly Property dflsys() As Byte()
            Get
                Return CType(ResourceManager.GetObject("dflsys"), Byte())
            End Get
        End Property

        Friend ReadOnly Property dfldicsys() As Byte()
            Get
                Return CType(ResourceManager.GetObject("dfldicsys"), Byte())
            End Get
        End Property

    End Module

End Namespace
