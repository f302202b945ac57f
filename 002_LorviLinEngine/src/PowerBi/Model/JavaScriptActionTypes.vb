' Message type names exchanged with the JavaScript side, each written as "@group/ACTION". Each
' string must match exactly the value the other side uses, so renaming one silently breaks that
' message.
Namespace PowerBi.Model

    Public Class JavaScriptActionTypes
	''' <summary>
	''' Locale group: reads the locale, and reads or sets the one used by Power BI.
	''' </summary>
	Public Const GET_LOCALE As String = "@locale/GET_LOCALE"
	Public Const GET_POWERBI_LOCALE As String = "@locale/GET_POWERBI_LOCALE"
	Public Const SET_POWERBI_LOCALE As String = "@locale/SET_POWERBI_LOCALE"
	''' <summary>
	''' Import group: opening the import window, importing a visual, and lifecycle notifications.
	''' </summary>
	Public Const OPEN_IMPORT_WINDOW As String = "@import/OPEN_IMPORT_WINDOW"
	Public Const IMPORT_VISUAL As String = "@import/IMPORT_VISUAL"
    Public Const NOTIFY_REPORT_CHANGE As String = "@import/NOTIFY_REPORT_CHANGE"
	Public Const APP_RENDERED As String = "@import/APP_RENDERED"
	''' <summary>
	''' Screenshot group: page load, screenshot result or error, visual offset, and browser size.
	''' </summary>
	Public Const PAGE_LOAD As String = "@screenshot/PAGE_LOAD"
	Public Const SCREENSHOT_AVAILABLE As String = "@screenshot/SCREENSHOT_AVAILABLE"
	Public Const SCREENSHOT_ERROR As String = "@screenshot/SCREENSHOT_ERROR"
	Public Const GET_VISUAL_OFFSET As String = "@screenshot/GET_VISUAL_OFFSET"
	Public Const SET_BROWSER_SIZE As String = "@screenshot/SET_BROWSER_SIZE"
	''' <summary>
	''' Auth group; GET_TOKEN is the message a token request travels through.
	''' </summary>
	Public Const GET_TOKEN As String = "@auth/GET_TOKEN"
	Public Const DISCONNECT As String = "@auth/DISCONNECT"
	Public Const GET_USER_DESCRIPTION As String = "@auth/GET_USER_DESCRIPTION"
	''' <summary>
	''' Update group: listing, refreshing, navigating to, and updating inserted visuals.
	''' </summary>
	Public Const GET_VISUALS As String = "@update/GET_VISUALS"
	Public Const GO_TO_VISUAL As String = "@update/GO_TO_VISUAL"
	Public Const WARN_OUT_OF_DATE_LIST As String = "@update/WARN_OUT_OF_DATE_LIST"
	Public Const SHOULD_REFRESH As String = "@update/SHOULD_REFRESH"
	Public Const UPDATE_VISUALS As String = "@update/UPDATE_VISUALS"
	Public Const AWAIT_UPDATE_RESULT As String = "@update/AWAIT_UPDATE_RESULT"
	Public Const AUTHENTICATED_FROM_UPDATE As String = "@update/AUTHENTICATED_FROM_UPDATE"
	Public Const GO_TO_SOURCE As String = "@update/GO_TO_SOURCE"
	Public Const CANCEL_UPDATE As String = "@update/CANCEL_UPDATE"
	Public Const OPEN_LINK As String = "@update/OPEN_LINK"
	Public Const IS_FEATURE_ENABLED As String = "@feature/IS_FEATURE_ENABLED"

End Class

End Namespace
