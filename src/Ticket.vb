' Maps one row of dbo.Ticket for LINQ to SQL. Every column setter does nothing when the value is
' unchanged; otherwise it raises PropertyChanging, writes the backing field, then raises
' PropertyChanged with the property name, which lets a DataContext track edits. The Caisse
' association keeps both sides consistent: it moves the ticket between the Tickets collections of
' the old and new Caisse and copies the key into _idCaisse. Once that association is loaded or
' assigned, the raw idCaisse key can no longer be set directly.
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table([Name]:="dbo.Ticket")> _
Public Class Ticket
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    Private _id As Integer

    Private _idCaisse As Integer

    Private _idVendeur As Integer

    Private _montant As Decimal

    Private _nomClient As String

    Private _optionTicket As System.Nullable(Of Integer)

    Private _heure As Date

    Private _idFidel As System.Nullable(Of Integer)

    Private _obs As String

    Private _detaxeInfo As String

    Private _idPreviousTicket As System.Nullable(Of Integer)

    Private _dateChange As System.Nullable(Of Date)

    Private _empreinte As String

    Private _Caisse As EntityRef(Of Caisse)

    ''' <summary>
    ''' A single shared instance with an empty property name is reused for every PropertyChanging
    ''' notification instead of allocating one per change.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Public Sub New()
        MyBase.New()
        ' EntityRef is a structure, and its default value holds no loaded or assigned Caisse. This
        ' lets idCaisse be set freely until a Caisse is loaded or assigned.
        Me._Caisse = CType(Nothing, EntityRef(Of Caisse))
    End Sub

    ''' <summary>
    ''' The database generates this identity key. AutoSync.OnInsert copies the generated value back
    ''' into _id after the insert, so a new, unsaved ticket reads 0.
    ''' </summary>
    <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(ByVal value As Integer)
            If ((Me._id = value) = False) Then
                Me.SendPropertyChanging()
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    <Column(Storage:="_idCaisse", DbType:="Int NOT NULL")> _
    Public Property idCaisse() As Integer
        Get
            Return Me._idCaisse
        End Get
        Set(ByVal value As Integer)
            If ((Me._idCaisse = value) = False) Then
                ' Changing the key while the Caisse reference is loaded or assigned would leave
                ' the two out of step. The key must then be changed through the Caisse property
                ' instead.
                If Me._Caisse.HasLoadedOrAssignedValue Then
                    Throw New System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._idCaisse = value
                Me.SendPropertyChanged("idCaisse")
            End If
        End Set
    End Property

    <Column(Storage:="_idVendeur", DbType:="Int NOT NULL")> _
    Public Property idVendeur() As Integer
        Get
            Return Me._idVendeur
        End Get
        Set(ByVal value As Integer)
            If ((Me._idVendeur = value) = False) Then
                Me.SendPropertyChanging()
                Me._idVendeur = value
                Me.SendPropertyChanged("idVendeur")
            End If
        End Set
    End Property

    <Column(Storage:="_montant", DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montant() As Decimal
        Get
            Return Me._montant
        End Get
        Set(ByVal value As Decimal)
            If ((Me._montant = value) = False) Then
                Me.SendPropertyChanging()
                Me._montant = value
                Me.SendPropertyChanged("montant")
            End If
        End Set
    End Property

    <Column(Storage:="_nomClient", DbType:="VarChar(30)")> _
    Public Property nomClient() As String
        Get
            Return Me._nomClient
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals accepts Nothing on either side. Nothing and an empty string
            ' count as different, so switching between them raises the change notifications.
            If (String.Equals(Me._nomClient, value) = False) Then
                Me.SendPropertyChanging()
                Me._nomClient = value
                Me.SendPropertyChanged("nomClient")
            End If
        End Set
    End Property

    <Column(Storage:="_optionTicket", DbType:="Int")> _
    Public Property optionTicket() As System.Nullable(Of Integer)
        Get
            Return Me._optionTicket
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            ' Nullable Equals treats two empty values as equal and an empty value against 5 as
            ' different, so clearing the option counts as a change.
            If (Me._optionTicket.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._optionTicket = value
                Me.SendPropertyChanged("optionTicket")
            End If
        End Set
    End Property

    <Column(Storage:="_heure", DbType:="DateTime NOT NULL")> _
    Public Property heure() As Date
        Get
            Return Me._heure
        End Get
        Set(ByVal value As Date)
            If ((Me._heure = value) = False) Then
                Me.SendPropertyChanging()
                Me._heure = value
                Me.SendPropertyChanged("heure")
            End If
        End Set
    End Property

    <Column(Storage:="_idFidel", DbType:="Int")> _
    Public Property idFidel() As System.Nullable(Of Integer)
        Get
            Return Me._idFidel
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If (Me._idFidel.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._idFidel = value
                Me.SendPropertyChanged("idFidel")
            End If
        End Set
    End Property

    <Column(Storage:="_obs", DbType:="VarChar(255)")> _
    Public Property obs() As String
        Get
            Return Me._obs
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._obs, value) = False) Then
                Me.SendPropertyChanging()
                Me._obs = value
                Me.SendPropertyChanged("obs")
            End If
        End Set
    End Property

    <Column(Storage:="_detaxeInfo", DbType:="VarChar(255)")> _
    Public Property detaxeInfo() As String
        Get
            Return Me._detaxeInfo
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._detaxeInfo, value) = False) Then
                Me.SendPropertyChanging()
                Me._detaxeInfo = value
                Me.SendPropertyChanged("detaxeInfo")
            End If
        End Set
    End Property

    <Column(Storage:="_idPreviousTicket", DbType:="Int")> _
    Public Property idPreviousTicket() As System.Nullable(Of Integer)
        Get
            Return Me._idPreviousTicket
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If (Me._idPreviousTicket.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._idPreviousTicket = value
                Me.SendPropertyChanged("idPreviousTicket")
            End If
        End Set
    End Property

    ''' <summary>
    ''' SmallDateTime stores time only to the minute, so seconds set here are not kept once the row
    ''' is saved and reloaded.
    ''' </summary>
    <Column(Storage:="_dateChange", DbType:="SmallDateTime")> _
    Public Property dateChange() As System.Nullable(Of Date)
        Get
            Return Me._dateChange
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If (Me._dateChange.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._dateChange = value
                Me.SendPropertyChanged("dateChange")
            End If
        End Set
    End Property

    <Column(Storage:="_empreinte", DbType:="NVarChar(256)")> _
    Public Property empreinte() As String
        Get
            Return Me._empreinte
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._empreinte, value) = False) Then
                Me.SendPropertyChanging()
                Me._empreinte = value
                Me.SendPropertyChanged("empreinte")
            End If
        End Set
    End Property

    <Association(Name:="Caisse_Ticket", Storage:="_Caisse", ThisKey:="idCaisse", OtherKey:="id", IsForeignKey:=True)> _
    Public Property Caisse() As Caisse
        Get
            Return Me._Caisse.Entity
        End Get
        Set(ByVal value As Caisse)
            Dim previousValue As Caisse = Me._Caisse.Entity
            ' The second test also lets a first assignment of Nothing through, so the reference
            ' becomes marked as assigned even when no Caisse is set.
            If ((Object.Equals(previousValue, value) = False) OrElse (Me._Caisse.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If ((previousValue Is Nothing) = False) Then
                    ' The old link is cleared before the ticket leaves the previous Caisse's
                    ' Tickets, so the reference is already detached while that collection changes.
                    Me._Caisse.Entity = Nothing
                    previousValue.Tickets.Remove(Me)
                End If
                Me._Caisse.Entity = value
                If ((value Is Nothing) = False) Then
                    value.Tickets.Add(Me)
                    ' This writes the backing field rather than idCaisse, whose setter would throw
                    ' now that the reference has an assigned value. For example, attaching a
                    ' Caisse whose id is 7 makes idCaisse read 7.
                    Me._idCaisse = value.id
                Else
                    ' Detaching the Caisse resets the key to the Integer default, 0.
                    Me._idCaisse = CType(Nothing, Integer)
                End If
                Me.SendPropertyChanged("Caisse")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Listeners receive the shared empty-name arguments, so they learn that some property is about
    ''' to change but not which one.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing) = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        ' Unlike the changing event, this builds new arguments each time, carrying the name passed
        ' by the setter.
        If ((Me.PropertyChangedEvent Is Nothing) = False) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
