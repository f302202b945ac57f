' Backs the insert button of the cross-reference pane. The button's enabled state and the
' subsection flag come from the shared cross-reference provider. Both are re-announced whenever
' that provider raises CrossReferenceChanged. Running the command takes the provider's current
' insertable reference and inserts it at the current selection. It then records a tracking action
' whose metadata holds that same reference and the referenced object type.
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Tracking
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.CrossReferencing.ViewModels
Public Class InsertViewModel
    Inherits NotifyPropertyChangedBase

#Region "Members"

    Private ReadOnly _inserter As Inserter
    Private ReadOnly _crossReferenceHelper As ICrossReferenceHelper
    Private ReadOnly _crossReferenceProvider As ICrossReferenceProvider

#End Region

#Region "Properties"

    Public ReadOnly Property InsertLabel As String = Messages.Common2.Insert
    Public ReadOnly Property NotSupported As String = Messages.CrossReferencing.SubsectionNotYetSupported

    Public ReadOnly Property InsertCommand As ICommand
        Get
            ' A new command object is built on every read of this property.
            Return New EngineActionCommand(AddressOf Insert, "Insert cross-reference", New PowerpointEngineCheckList(True, True))
        End Get
    End Property

    Private Sub Insert()
        ' The reference is read once, so the inserted object and the tracked one are the same.
        Dim crossReference = _crossReferenceProvider.InsertableCrossReference
        _inserter.InsertInto(_crossReferenceHelper.GetSelection, crossReference)
        Dim metadata = New CrossReferenceMetadata(crossReference, _crossReferenceProvider.ReferencedObjectType)

        StatsTracker.TrackSingleAction(LorviLinActions.PPTInsertCrossReference, metadata)
    End Sub

    Public ReadOnly Property IsInsertEnabled As Boolean
        Get
            Return _crossReferenceProvider.IsInsertable
        End Get
    End Property

    Public ReadOnly Property IsSubsection As Boolean
        Get
            ' True only when something is selected that cannot be inserted. For example,
            ' HasSelection = True and IsInsertable = False gives True, while no selection gives
            ' False.
            Return _crossReferenceProvider.HasSelection AndAlso Not IsInsertEnabled
        End Get
    End Property

#End Region

    Public Sub New(crossReferenceProvider As ICrossReferenceProvider)
        _inserter = New Inserter
        _crossReferenceHelper = New CrossReferenceHelper
        _crossReferenceProvider = crossReferenceProvider

        ' Both properties read the provider, so each change must re-announce both of them.
        AddHandler _crossReferenceProvider.CrossReferenceChanged, Sub() NotifyPropertyChanged("IsInsertEnabled")
        AddHandler _crossReferenceProvider.CrossReferenceChanged, Sub() NotifyPropertyChanged("IsSubsection")
    End Sub
End Class
End Namespace
