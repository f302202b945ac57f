' Preview comes first, so it is 0 and the default of an unset RefreshScopes.
Namespace PowerPoint.TOCV3.Refresh
Public Enum RefreshScopes
    Preview
    UpdatedContent
    RecreateDividers
    RecreateEverything
    RefreshThumbnailsOnly
End Enum
End Namespace
