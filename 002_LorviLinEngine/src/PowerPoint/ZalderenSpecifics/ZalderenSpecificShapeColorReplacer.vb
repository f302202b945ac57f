' Decorates another shape color replacer: shapes carrying the checked tag are skipped, and every
' other shape goes to the wrapped replacer with the action unchanged.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ZalderenSpecifics
	Public Class ZalderenSpecificShapeColorReplacer
		Implements ColorReplacement.ColorReplacers.IShapeColorReplacer

		Private ReadOnly _decoratedShapeColorReplacer As ColorReplacement.ColorReplacers.IShapeColorReplacer

		Public Sub New(decoratedShapeColorReplacer As ColorReplacement.ColorReplacers.IShapeColorReplacer)
			_decoratedShapeColorReplacer = decoratedShapeColorReplacer
		End Sub

		Public Sub Replace(shape As Microsoft.Office.Interop.PowerPoint.Shape, colorReplacementAction As ColorReplacement.IColorReplacementAction) Implements ColorReplacement.ColorReplacers.IShapeColorReplacer.Replace
			Try
				Dim hasTag As Boolean = shape.Tags.HasTag("THINKCELLSHAPEDONOTDELETE")
				If hasTag Then Return
			Catch
			End Try
			' Also reached when reading the tags throws, because the empty Catch lets such shapes
			' fall through to the wrapped replacer.
			_decoratedShapeColorReplacer.Replace(shape, colorReplacementAction)
		End Sub
	End Class
End Namespace
