' Tabs of the settings view, listed in order from About to AiPane.
Namespace Settings.ViewModels
Public Enum SettingsTab
    About
    Library
    Export
    Shortcuts
    Print
    TemplatesAndStyles
    SlideConverter
    Misc
    AiPane
End Enum
End Namespace
