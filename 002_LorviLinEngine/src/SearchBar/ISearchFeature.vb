' A search bar feature that carries settable SearchFeatureProperties.
Namespace SearchBar
Public Interface ISearchFeature
    Property SearchFeatureProperties As SearchFeatureProperties
End Interface
End Namespace
