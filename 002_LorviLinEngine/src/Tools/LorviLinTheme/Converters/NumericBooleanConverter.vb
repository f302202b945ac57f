' Tests a bound number against a configured threshold and returns a Boolean. Because it is also a
' MarkupExtension that returns itself, XAML can create and configure it inline with
' ComparisonNumber and ComparisonType. Convert first rejects non-numeric values through
' IsNumericType, then widens the value to Double and applies the chosen operator with the value on
' the left.
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Markup

' ReSharper disable once CheckNamespace
Namespace Tools.LorviLinTheme.Converters
    Public Class NumericBooleanConverter
        Inherits MarkupExtension
        Implements IValueConverter

#Region "Public Enums"

        ''' <summary>
        ''' Selects the operator Convert applies. IsEqualTo has the value zero, so it is the
        ''' comparison used when ComparisonType is never set.
        ''' </summary>
        Public Enum NumericComparisonType
            IsEqualTo
            IsNotEqualTo
            IsLessThan
            IsGreaterThan
            IsLessOrEqual
            IsGreaterOrEqual
        End Enum

#End Region


#Region "Public Properties"

        ''' <summary>
        ''' The right-hand side of every comparison. If it is not set, it defaults to 0.
        ''' </summary>
        Public Property ComparisonNumber() As Double

        Public Property ComparisonType() As NumericComparisonType

#End Region

#Region "Public methods"

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing and non-numeric types return False for every ComparisonType, including
            ' IsNotEqualTo. SByte, Boolean and String are not in IsNumericType's list, so they
            ' also return False.
            If value Is Nothing OrElse Not IsNumericType(value.GetType()) Then
                Return False
            End If

            ' Careful to use the same numeric type when doing the comparison to avoid, for example, sbyte overflow
            Dim number = System.Convert.ToDouble(value)

            ' The comparisons are exact Double comparisons, so a computed 0.30000000000000004 is
            ' not equal to 0.3. For example, IsGreaterThan with ComparisonNumber 5 and value 7
            ' returns True.
            Select Case ComparisonType
                Case NumericComparisonType.IsGreaterThan
                    Return number > ComparisonNumber
                Case NumericComparisonType.IsLessThan
                    Return number < ComparisonNumber
                Case NumericComparisonType.IsEqualTo
                    Return ComparisonNumber = number
                Case NumericComparisonType.IsNotEqualTo
                    Return ComparisonNumber <> number
                Case NumericComparisonType.IsGreaterOrEqual
                    Return number >= ComparisonNumber
                Case NumericComparisonType.IsLessOrEqual
                    Return number <= ComparisonNumber
                Case Else
                    ' This is reached only when ComparisonType holds a number outside the declared
                    ' members, such as an integer cast to the enum.
                    Throw New InvalidEnumArgumentException("ComparisonType")
            End Select
        End Function

        ''' <summary>
        ''' Decides by TypeCode over the ten listed numeric codes. For a generic Nullable type it
        ''' recurses on the underlying type, so Nullable(Of Integer) counts as numeric, while any
        ''' other Object-coded type does not.
        ''' </summary>
        Protected Shared Function IsNumericType(type As Type) As Boolean
            If type Is Nothing Then Return False

            Select Case System.Type.GetTypeCode(type)
                Case TypeCode.Byte, TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                    Return True
                Case TypeCode.[Object]
                    If type.IsGenericType AndAlso type.GetGenericTypeDefinition() Is GetType(Nullable(Of )) Then
                        Return IsNumericType(Nullable.GetUnderlyingType(type))
                    End If
                    Return False
                Case Else
                    Return False
            End Select
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Returning the instance itself lets a markup expression like
        ''' {local:NumericBooleanConverter ComparisonNumber=0, ComparisonType=IsGreaterThan} serve
        ''' directly as a Converter, with one instance per use.
        ''' </summary>
        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function

#End Region

    End Class
End Namespace
