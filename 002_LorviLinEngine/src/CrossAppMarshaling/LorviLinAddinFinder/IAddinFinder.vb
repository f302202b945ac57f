Imports Microsoft.Office.Interop

''
''   -------------------------------------------------------------------------------------------
''   WARNING: CAREFUL MODIFICATION COULD RESULT IN INSTABILITY ISSUE OR CRASH. DOUBLE CHECK
''
''               - COMPATIBILITY WITH XP
''               - COMPATIBILITY WITH OFFICE 2013
''               - COMPATIBILITY WITH OFFICE 2016
''               - COMPATIBILITY WITH OFFICE 2007
''               - COMPATIBILITY WITH OFFICE 2010
''
''      Add test routine in the function testExportInPres to default the issue made by your
''      modification.
''
''   -------------------------------------------------------------------------------------------
''

Namespace CrossAppMarshaling.LorviLinAddinFinder
''' <summary>
''' General interface to get the LorviLin wrapper in any Office app
''' </summary>
''' <remarks></remarks>
Public Interface IAddinFinder

    ''' <summary>
    ''' One lookup per Office host. Each takes that host's Application object and returns the
    ''' matching typed wrapper interface.
    ''' </summary>
    Function GetExcelAddinWrapper(application As Microsoft.Office.Interop.Excel.Application) As IExcelMethods
    Function GetPowerPointAddinWrapper(application As MsPowerPoint.Application) As IPptMethods
    Function GetWordAddinWrapper(application As MsWord.Application) As IWordMethods

End Interface

End Namespace
