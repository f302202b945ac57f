' Wraps a deserialized table style DTO with the display data a style list needs: a name, a team
' flag, and a thumbnail held both as bytes and as an image. The row style properties read straight
' from the DTO, and ApplyTo passes the shape to the DTO, so all the styling logic lives in the
' DTO. The short constructor fills in the team flag and thumbnail, and the long one stores them as
' given.
Imports System.Drawing
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools.Licensing

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles
    Public Class TableStyle

        Public Property Name As String
        ''' <summary>
        ''' FullName is copied from Name once, in the constructor, so a later change to Name does
        ''' not update it.
        ''' </summary>
        Public ReadOnly Property FullName As String
        Public ReadOnly Property IsTeamStyle As Boolean
        Public ReadOnly Property Thumbnail As Byte()
        Public ReadOnly Property ThumbnailImage As Image
        Public ReadOnly Property HeaderRowStyle As IRowStyle
            Get
                Return _serializableTableStyleDTO.HeaderRowStyle
            End Get
        End Property
        Public ReadOnly Property StandardEvenRowStyle As IRowStyle
            Get
                Return _serializableTableStyleDTO.StandardEvenRowStyle
            End Get
        End Property
        Public ReadOnly Property StandardOddRowStyle As IRowStyle
            Get
                Return _serializableTableStyleDTO.StandardOddRowStyle
            End Get
        End Property
        Public ReadOnly Property LastRowStyle As IRowStyle
            Get
                Return _serializableTableStyleDTO.LastRowStyle
            End Get
        End Property

        Public ReadOnly Property SerializableTableStyleDTO As ITableStyleDTO
            Get
                Return _serializableTableStyleDTO
            End Get
        End Property

        Private ReadOnly _serializableTableStyleDTO As ITableStyleDTO

        Public Sub New(serializableTableStyleDTO As ITableStyleDTO, name As String)
            ' The team flag comes from the current user's admin or integrator option, and the
            ' thumbnail bytes are built by TableStyleFileLoader from the DTO itself.
            Me.New(serializableTableStyleDTO, name, OptionSystem.IsAdminOrIntegrator, TableStyleFileLoader.GetThumbnailAsBytes(serializableTableStyleDTO))
        End Sub

        Public Sub New(serializableTableStyleDTO As ITableStyleDTO, name As String, isTeamStyle As Boolean, thumbnail As Byte())
            Me.Name = name
            Me.IsTeamStyle = isTeamStyle
            FullName = Me.Name
            Me.Thumbnail = thumbnail

            ' The image is decoded once, here, so ThumbnailImage and Thumbnail stay as they were
            ' at construction.
            ThumbnailImage = thumbnail.ToBitmapImage()

            _serializableTableStyleDTO = serializableTableStyleDTO
        End Sub

        Public Sub ApplyTo(shape As Microsoft.Office.Interop.PowerPoint.Shape)
            SerializableTableStyleDTO.ApplyTo(shape)
        End Sub

    End Class
End Namespace
