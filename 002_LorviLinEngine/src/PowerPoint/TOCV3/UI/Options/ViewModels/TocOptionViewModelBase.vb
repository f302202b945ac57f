' The Value getter always calls the subclass's InnerGetValue. The setter passes InnerSetValue as
' the core update to the injected command chain, so decorators such as saving or statistics run
' around each write. Unchanged values are skipped, and exceptions from the chain are caught and
' passed to the engine's exception handler. A property-changed notification follows every forced
' write.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands

Namespace PowerPoint.TOCV3.UI.Options.ViewModels
''' <summary>
''' Value source view model that abstracts its inner get and set implementation (by an underlying <see cref="TocContentOptions"/> for example).
''' </summary>
Public MustInherit Class TocOptionViewModelBase(Of T)
    Inherits NotifyPropertyChangedBase
    Implements ITocOptionViewModel(Of T)

    Private ReadOnly Property ValueUpdateCommand As IValueUpdateCommand(Of T)
    Protected ReadOnly Property TocOptions As PowerpointToolbox.TOCV3.TocContentOptions
    Public Overridable ReadOnly Property ToolTip As String = Nothing Implements ITocOptionViewModel(Of T).ToolTip

    Protected MustOverride Function InnerGetValue() As T
    Public MustOverride ReadOnly Property Description As String Implements ITocOptionViewModel(Of T).Description


    Public Event ValueChanged() Implements ITocOptionViewModel(Of T).ValueChanged
    Public Property Value As T Implements ITocOptionViewModel(Of T).Value
        Get
            Return InnerGetValue()
        End Get
        Set(Value As T)
            Dim currentValue As T = Me.Value
            ' For example, setting 1.5 on a Single option that already holds 1.5 exits without
            ' running the command or raising any event. When the current value is Nothing, Equals
            ' is not called and the write always goes ahead.
            If currentValue IsNot Nothing AndAlso currentValue.Equals(Value) Then Exit Property

            ForceValue(Value)
            ' Raised after ForceValue returns, including when the command failed and the engine's
            ' handler returned.
            RaiseEvent ValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Skips the equality check, so a subclass can push a value unconditionally.
    ''' </summary>
    Protected Sub ForceValue(newValue As T)
        Try
            ' The catch covers exceptions thrown by every decorator in the chain as well as by
            ' InnerSetValue.
            ValueUpdateCommand.Execute(newValue, AddressOf InnerSetValue)
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Agenda Design - Option Value Set", True, Nothing)
        End Try

        ' In readonly case : Nothing could change while still forcing the value
        NotifyPropertyChanged(NameOf(Value))
    End Sub

    Protected MustOverride Sub InnerSetValue(newValue As T)

    Protected Sub New(valueUpdateCommand As IValueUpdateCommand(Of T),
                      tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
        _ValueUpdateCommand = valueUpdateCommand
        _TocOptions = tocOptions
    End Sub
End Class
End Namespace
