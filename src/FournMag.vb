Imports System.ComponentModel
Imports System.Data.Linq.Mapping

''' <summary>
''' LINQ to SQL mapping of dbo.FournMag, one row per shop, with its accounting fields.
''' </summary>
<Table([Name]:="dbo.FournMag")> _
Public Class FournMag
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    Private _id As Integer

    Private _raison_sociale As String

    Private _compteAuxiliaire As String

    Private _libelleCompta As String

    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    ''' <summary>
    ''' Identity key: left out of the INSERT and copied back into _id after it by LINQ to SQL,
    ''' without raising events.
    ''' </summary>
    <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(ByVal value As Integer)
            If ((Me._id = value) = False) Then
                ' Changing goes out before the field is written, which lets a LINQ to SQL change
                ' tracker keep the original row values.
                Me.SendPropertyChanging()
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The 50-character and not-null limits come from the mapping; the setter enforces neither.
    ''' </summary>
    <Column(Storage:="_raison_sociale", DbType:="VarChar(50) NOT NULL", CanBeNull:=False)> _
    Public Property raison_sociale() As String
        Get
            Return Me._raison_sociale
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals compares ordinally and copes with Nothing on either side.
            ' Nothing to Nothing is no change, while Nothing to "" is a change, as is "abc" to
            ' "ABC".
            If (String.Equals(Me._raison_sociale, value) = False) Then
                Me.SendPropertyChanging()
                Me._raison_sociale = value
                Me.SendPropertyChanged("raison_sociale")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Optional account code, VarChar(17); Nothing maps to NULL.
    ''' </summary>
    <Column(Storage:="_compteAuxiliaire", DbType:="VarChar(17)")> _
    Public Property compteAuxiliaire() As String
        Get
            Return Me._compteAuxiliaire
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._compteAuxiliaire, value) = False) Then
                Me.SendPropertyChanging()
                Me._compteAuxiliaire = value
                Me.SendPropertyChanged("compteAuxiliaire")
            End If
        End Set
    End Property

    <Column(Storage:="_libelleCompta", DbType:="VarChar(35)")> _
    Public Property libelleCompta() As String
        Get
            Return Me._libelleCompta
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._libelleCompta, value) = False) Then
                Me.SendPropertyChanging()
                Me._libelleCompta = value
                Me.SendPropertyChanged("libelleCompta")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        ' PropertyChangingEvent is the hidden delegate field that VB creates for the event. It is
        ' Nothing while no handler is attached, and then nothing is raised.
        If ((Me.PropertyChangingEvent Is Nothing) = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If ((Me.PropertyChangedEvent Is Nothing) = False) Then
            ' Fresh arguments carrying the property name are built for each call, unlike the
            ' shared empty-name arguments used for PropertyChanging.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
