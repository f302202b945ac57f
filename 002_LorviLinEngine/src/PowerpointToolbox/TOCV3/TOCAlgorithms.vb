' Keeps a registry of TOC algorithm types and builds a configured algorithm from its UID. The
' shared constructor fills AvailableAlgorithms with one instance of each type, keyed by the UID
' that instance reports. These entries are built with Nothing for all three DALs, so they carry no
' presentation. CreateAlgorithmFrom maps a UID string to a new algorithm wired with a reminder
' DAL, a slide DAL and a shape DAL for the given presentation, and throws for any unknown UID.
' PresentationSupportsInDividerRename reads the UID stored for a presentation and allows
' in-divider renaming for only two algorithms.
Imports DocumentFormat.OpenXml.Drawing
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.CustomAlgo
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.TOCV3
Public Class TOCAlgorithms
    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, so two types reporting the same UID would make
    ''' type initialization fail.
    ''' </summary>
    Shared Sub New()
        AvailableAlgorithms = New Dictionary(Of String, TOCalgorithm)()
        Dim algo As New TOCalgorithm(Nothing, Nothing, Nothing)
        AvailableAlgorithms.Add(algo.UID, algo)

        algo = New TocAlgoDaldano(Nothing, Nothing, Nothing)
        AvailableAlgorithms.Add(algo.UID, algo)

        algo = New TocAlgoSingleShapes(Nothing, Nothing, Nothing)
        AvailableAlgorithms.Add(algo.UID, algo)

        algo = New TocAlgoScriptedShapes(Nothing, Nothing, Nothing)
        AvailableAlgorithms.Add(algo.UID, algo)

        algo = New TocAlgoMessier(Nothing, Nothing, Nothing)
        AvailableAlgorithms.Add(algo.UID, algo)

        algo = New TocAlgoElbeTro(Nothing, Nothing, Nothing)
        AvailableAlgorithms.Add(algo.UID, algo)

        algo = New TocAlgoObmeniaCompatibility(Nothing, Nothing, Nothing)
        AvailableAlgorithms.Add(algo.UID, algo)
    End Sub

    Public Shared ReadOnly AvailableAlgorithms As Dictionary(Of String, TOCalgorithm)

    ''' <summary>
    ''' Every call creates new DAL instances bound to the given presentation. For example,
    ''' "MessierTocAlgo" yields TocAlgoMessier with MessierShapeDAL alongside ReminderShapesDAL and
    ''' SlideDAL.
    ''' </summary>
    Public Shared Function CreateAlgorithmFrom(algoUID As String, presentationAsTocItem As IPresentationAsTocItem) _
        As TOCalgorithm
        Select Case algoUID
            Case "Standard"
                    Return New TOCalgorithm(New ReminderShapesDAL(presentationAsTocItem), New SlideDAL(presentationAsTocItem), New ShapeDAL(presentationAsTocItem))
            Case "LOr00000TocAlgo"
                ' The "LOr00000TocAlgo" key builds TocAlgoDaldano paired with PrivanexShapeDAL.
                Return New TocAlgoDaldano(New ReminderShapesDAL(presentationAsTocItem), New SlideDAL(presentationAsTocItem), New PrivanexShapeDAL(presentationAsTocItem))
            Case "TocAlgoElbeTro"
                    ' ElbeTro is the only algorithm with its own reminder and slide DALs. The
                    ' others share ReminderShapesDAL and SlideDAL and differ only in the shape
                    ' DAL.
                    Return New TocAlgoElbeTro(New ElbeTroReminderDAL(presentationAsTocItem), New ElbeTroSlideDAL(presentationAsTocItem), New ElbeTroShapeDAL(presentationAsTocItem))
            Case "TocAlgoObmeniaCompatibility"
                Return New TocAlgoObmeniaCompatibility(New ReminderShapesDAL(presentationAsTocItem), New SlideDAL(presentationAsTocItem), New ObmeniaCompatibilityShapeDAL(presentationAsTocItem))
            Case "MessierTocAlgo"
                    Return New TocAlgoMessier(New ReminderShapesDAL(presentationAsTocItem), New SlideDAL(presentationAsTocItem), New MessierShapeDAL(presentationAsTocItem))
            Case "ScriptedShapesTocAlgo"
                    Return New TocAlgoScriptedShapes(New ReminderShapesDAL(presentationAsTocItem), New SlideDAL(presentationAsTocItem), New ScriptedShapeShapeDAL(presentationAsTocItem))
            Case "SingleShapesTocAlgo"
                Return New TocAlgoSingleShapes(New ReminderShapesDAL(presentationAsTocItem), New SlideDAL(presentationAsTocItem), New SingleShapeShapeDAL(presentationAsTocItem))
            ' Any other value, including an empty string, ends here with an error message
            ' exception instead of returning Nothing.
            Case Else
                    Throw New Common.Exceptions.ErrorMessageException(Messages.PowerPoint.Toc.Algorithm.TocAlgorithmNotFound)
        End Select

    End Function

    ''' <summary>
    ''' Only "Standard" and "ScriptedShapesTocAlgo" qualify. For example, a presentation whose
    ''' stored UID is "MessierTocAlgo" returns False.
    ''' </summary>
    Public Shared Function PresentationSupportsInDividerRename(pres As Microsoft.Office.Interop.PowerPoint.Presentation) _
        As Boolean
        Dim algo As String = TOCalgorithm.GetAlgoUID(pres)
        Return (algo = "Standard" OrElse algo = "ScriptedShapesTocAlgo")
    End Function
End Class
End Namespace
