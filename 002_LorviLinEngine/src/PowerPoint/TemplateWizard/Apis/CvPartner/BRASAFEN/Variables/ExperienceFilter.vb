' Ranks project experiences by how well they fit the filter data and keeps the top ones. Each
' experience scores its chargeable hours plus an exact-match bonus, or else a partial-match bonus,
' separately for sector and for service.
Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Class ExperienceFilter
        Implements IExperienceFilter
        Private ReadOnly _maxExperienceCount As Integer
        Private ReadOnly _pointsExactMatching As Integer
        Private ReadOnly _pointsPartialMatching As Integer

        Public Sub New(maxExperienceCount As Integer, pointsExactMatching As Integer, pointsPartialMatching As Integer)
            _maxExperienceCount = maxExperienceCount
            _pointsExactMatching = pointsExactMatching
            _pointsPartialMatching = pointsPartialMatching
        End Sub


        Public Function FilterAndSortExperiences(experiences As IEnumerable(Of CV.IExperience), cvFilterData As CV.CvFilterData) As IEnumerable(Of CV.IExperience) Implements IExperienceFilter.FilterAndSortExperiences
            ' The sort is stable and deferred, so equal scores keep input order and scoring runs
            ' only when the result is enumerated; a count of zero or less yields nothing.
            Return experiences.OrderByDescending(Function(experience) ExperienceMatchEvaluator(experience, cvFilterData)).Take(_maxExperienceCount)
        End Function

        Private Function ExperienceMatchEvaluator(experience As CV.IExperience, cvFilterData As CV.CvFilterData) As Integer
            Dim totalScore As Integer = experience.ChargeableHours
            ' Exact matching compares against "Sector / SubSector". A null Sector gives Nothing,
            ' which GetValueOrDefault turns into False. Example: 40 hours, exact 100, partial 30,
            ' exact sector and partial service gives 170.
            If (experience.Sector?.MatchesInOneLanguage($"{cvFilterData.SectorName}{" / "}{cvFilterData.SubSectorName}")).GetValueOrDefault Then
                totalScore += _pointsExactMatching
            ElseIf (experience.Sector?.PartiallyMatchesInOneLanguage(cvFilterData.SectorName)).GetValueOrDefault Then
                totalScore += _pointsPartialMatching
            End If

            If (experience.Service?.MatchesInOneLanguage($"{cvFilterData.ServiceName}{" / "}{cvFilterData.SubServiceName}")).GetValueOrDefault Then
                totalScore += _pointsExactMatching
            ElseIf (experience.Service?.PartiallyMatchesInOneLanguage(cvFilterData.ServiceName)).GetValueOrDefault Then
                totalScore += _pointsPartialMatching
            End If

            Return totalScore
        End Function
    End Class
End Namespace
