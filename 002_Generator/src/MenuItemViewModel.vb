' Builds one node of the help menu tree from UI entities. The main constructor recurses through
' the entity collection to build all descendants. The second constructor creates separator
' entries. Every property setter raises a change notification.
Imports Xceed.Wpf.Toolkit
Imports DBController
Imports System.Collections.ObjectModel

Public Class MenuItemViewModel
    Inherits ViewModel

    Private _Header As String
    Private _Link As String
    ''' <summary>
    ''' Defaults to enabled. The main constructor disables the item when the entity's ExtraInfo
    ''' contains "disabled".
    ''' </summary>
    Private _IsEnabled As Boolean = True
    Private _IsSeparator As Boolean = False
    Private _objChildren As ObservableCollection(Of MenuItemViewModel)
    Private _ExtraInfo As String
    Private _IsRoot As Boolean = False

    Public Property Header() As String
        Get
            Return _Header
        End Get
        Set(value As String)
            _Header = value
            Me.OnPropertyChanged("Header")
        End Set
    End Property

    Public Property Link() As String
        Get
            Return _Link
        End Get
        Set(value As String)
            _Link = value
            Me.OnPropertyChanged("Link")
        End Set
    End Property

    Public Property IsEnabled() As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            _IsEnabled = value
            Me.OnPropertyChanged("IsEnabled")
        End Set
    End Property

    Public Property IsSeparator() As Boolean
        Get
            Return _IsSeparator
        End Get
        Set(value As Boolean)
            _IsSeparator = value
            Me.OnPropertyChanged("IsSeparator")
        End Set
    End Property

    Public Property Children() As ObservableCollection(Of MenuItemViewModel)
        Get
            Return _objChildren
        End Get
        Set(value As ObservableCollection(Of MenuItemViewModel))
            _objChildren = value
            Me.OnPropertyChanged("Children")
        End Set
    End Property

    Public Property ExtraInfo() As String
        Get
            Return _ExtraInfo
        End Get
        Set(value As String)
            _ExtraInfo = value
            Me.OnPropertyChanged("ExtraInfo")
        End Set
    End Property

    Public Property IsRoot() As Boolean
        Get
            Return _IsRoot
        End Get
        Set(value As Boolean)
            _IsRoot = value
            Me.OnPropertyChanged("IsRoot")
        End Set
    End Property

    ''' <summary>
    ''' Passing Nothing for objLink creates the root node titled "Help Topics". Otherwise the
    ''' header, link and flags come from the entity, and Designation selects which entries become
    ''' children.
    ''' </summary>
    Public Sub New(ByVal objLink As clsUIEntity, ByVal objLinksCol As clsUIEntityCol, ByVal Designation As String)

        If objLink Is Nothing Then
            _IsRoot = True
            _Header = "Help Topics"
        Else
            With objLink
                _Header = .TextLocalized
                ' Strips the target marker, the "help/" prefix and every "#". For example,
                ' "help/Intro.html[target=_blank]" becomes "Intro.html", and "Page.html#top"
                ' becomes "Page.htmltop".
                _Link = .LinkLocalized.Replace("[target=_blank]", "").Replace("help/", "").Replace("#", "")
                ' The search is case-sensitive, so "Disabled" would leave the item enabled.
                _IsEnabled = (.ExtraInfo.Contains("disabled") = False)
                _IsSeparator = False
                _ExtraInfo = .ExtraInfo
            End With
        End If

        ' Children are the entries with this designation and a non-empty Link, in Instance order.
        ' Each child recurses with its own designation: "Settings.Help.1" with Instance 3 gives
        ' "Settings.Help.1.3". Recursion stops at a node that has no matching entries.
        Dim objChildren = From s In objLinksCol Where s.Designation = Designation AndAlso Not String.IsNullOrEmpty(s.Link) Order By s.Instance Select New MenuItemViewModel(s, objLinksCol, Designation & "." & s.Instance.ToString())

        ' A separator is placed before each child flagged "newsection".
        Me.Children = New ObservableCollection(Of MenuItemViewModel)(objChildren.AddSeparators())
    End Sub

    ''' <summary>
    ''' The parameter is ignored. The node is always a separator, with no header, link or children.
    ''' </summary>
    Public Sub New(ByVal IsSeparator As Boolean)
        _IsSeparator = True
    End Sub


 End Class
