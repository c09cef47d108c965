' Two read-only item types for list controls. Each pairs a display label with a field name, and
' MyListData also records the kind of data the field holds. ToString returns the label, so a
' control that shows the object directly displays the label text.
Imports System.Windows

Public Class MyListData
    Private m_ItemLabel As String
    Private m_ItemField As String
    Private m_ItemFieldType As FieldType
    ''' <summary>
    ''' Tells the consumer how to treat the field's values: text, number, date or yes/no.
    ''' </summary>
    Public Enum FieldType
        ftString
        ftNumber
        ftDate
        ftBoolean
    End Enum
    Public ReadOnly Property ItemLabel() As String
        Get
            Return Me.m_ItemLabel
        End Get
    End Property

    Public ReadOnly Property ItemField() As String
        Get
            Return Me.m_ItemField
        End Get
    End Property

    Public ReadOnly Property ItemFieldType() As FieldType
        Get
            Return Me.m_ItemFieldType
        End Get
    End Property

    ''' <summary>
    ''' All three values are fixed here, because the properties have no setters.
    ''' </summary>
    Public Sub New(ByVal ItemLabel As String, ByVal ItemField As String, ByVal ItemFieldType As FieldType)
        Me.m_ItemLabel = ItemLabel
        Me.m_ItemField = ItemField
        Me.m_ItemFieldType = ItemFieldType
    End Sub
    Public Overrides Function ToString() As String
        Return Me.m_ItemLabel
    End Function
End Class
''' <summary>
''' Same label and field pairing as MyListData, without a field type.
''' </summary>
Public Class MyListData2
    Private m_ItemLabel As String
    Private m_ItemField As String
    Public ReadOnly Property ItemLabel() As String
        Get
            Return Me.m_ItemLabel
        End Get
    End Property

    Public ReadOnly Property ItemField() As String
        Get
            Return Me.m_ItemField
        End Get
    End Property

    Public Sub New(ByVal ItemLabel As String, ByVal ItemField As String)
        Me.m_ItemLabel = ItemLabel
        Me.m_ItemField = ItemField
    End Sub

    Public Overrides Function ToString() As String
        Return Me.m_ItemLabel
    End Function

End Class
