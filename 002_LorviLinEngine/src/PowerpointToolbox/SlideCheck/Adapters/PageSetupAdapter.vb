' Exposes the slide width and height of a PowerPoint page setup. Each value is read once through
' Dispatch and then cached for the life of the adapter.
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject

Namespace PowerpointToolbox.SlideCheck.Adapters

    Friend Class PageSetupAdapter
        Inherits OfficeDispatcher
        Implements IPageSetupAdapter

        Public ReadOnly PageSetup As Microsoft.Office.Interop.PowerPoint.PageSetup

        Sub New(pageSetup As Microsoft.Office.Interop.PowerPoint.PageSetup)
            Me.PageSetup = pageSetup
        End Sub

        Private _slideWidth As Single?

        ReadOnly Property SlideWidth As Single Implements IPageSetupAdapter.SlideWidth
            Get
                ' The nullable backing field marks whether the value has been read. After the
                ' first read, later calls return the cached number without touching the COM
                ' object, so a later change to the page setup is not seen here.
                If Not _slideWidth.HasValue Then _slideWidth = Dispatch(Function() PageSetup.SlideWidth)
                Return _slideWidth.Value
            End Get
        End Property

        Private _slideHeight As Single?

        ReadOnly Property SlideHeight As Single Implements IPageSetupAdapter.SlideHeight
            Get
                If Not _slideHeight.HasValue Then _slideHeight = Dispatch(Function() PageSetup.SlideHeight)
                Return _slideHeight.Value
            End Get
        End Property

    End Class

End Namespace
