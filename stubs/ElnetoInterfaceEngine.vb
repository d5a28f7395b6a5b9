' Stand-in for the maker's interface engine (ElnetoInterfaceEngine), the Outlook add-in that loads
' this module, which cannot be had here: the interfaces between engine and module, and a plain
' engine (a host) that loads a module by its ProgId over the Outlook stand-in and relays to it the
' explorer, new inspectors, the engine's Reply/Reply All buttons and menus, messages and shutdown.
Imports System.Threading
Imports ElnetoInterfaceEngine.EventSelectors
Imports Microsoft.Office.Interop.Outlook
Imports OutlookStandIn

Namespace ElnetoInterfaceEngine.EventSelectors

    Public Enum EventSelectorType
        esItemOpen
    End Enum

End Namespace

Namespace ElnetoInterfaceEngine

    Public Interface IModuleAPI
        ReadOnly Property Key As String
        ReadOnly Property RegistryName As String
        ReadOnly Property FriendlyName As String
        ReadOnly Property User As String
        ReadOnly Property Version As String
        Function YSStartup(ByRef engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
    End Interface

    ''' <summary>What the engine offers its modules (a class, as the module imports it).</summary>
    Public MustInherit Class IEngineAPI
        Public MustOverride ReadOnly Property olApp As Application
        Public MustOverride Sub YSSubscribeToItemEvent(subscriber As IModuleAPI, eventSelector As EventSelectorType, folderEntryId As String, folderStoreId As String)
        Public MustOverride Sub YSDeleteFromOutlookFolder(folder As OlDefaultFolders, subject As String)
    End Class

    ''' <summary>host: the engine, over a running Outlook stand-in.</summary>
    Public Class Engine
        Inherits IEngineAPI

        Private ReadOnly m_olApp As Application
        Private ReadOnly m_itemOpenSubscribers As New List(Of IModuleAPI)

        ''' <summary>Loads the module of that ProgId, starts it and opens Outlook's explorer to it.</summary>
        Public Sub New(olApp As Application, progId As String)
            m_olApp = olApp
            [Module] = CType(CreateObject(progId), IModuleAPI)
            [Module].YSStartup(Me)
            AddHandler m_olApp.NewInspector, AddressOf OnNewInspector
            [Module].YSExplorerOpen(olApp.ActiveExplorer())
        End Sub

        Public ReadOnly Property [Module] As IModuleAPI

        Public Overrides ReadOnly Property olApp As Application
            Get
                Return m_olApp
            End Get
        End Property

        ''' <summary>The engine's button, or its menu entry of that number: 1 Reply All in the explorer,
        ''' 2 in the inspector, 3 Reply in the explorer, 4 in the inspector. Unless the module sets
        ''' CancelDefault, Outlook's own action goes ahead on the selected items or the open one.
        ''' Returns CancelDefault.</summary>
        Public Function ButtonAction(buttonId As Integer, Optional fromMenu As Boolean = False) As Boolean
            Dim cancelDefault As Boolean = False
            If fromMenu Then [Module].YSMenuAction(buttonId, cancelDefault) Else [Module].YSButtonAction(buttonId, cancelDefault)
            If Not cancelDefault Then OutlookAction(buttonId)
            Return cancelDefault
        End Function

        Public Function SendMessage(message As String) As String
            Return [Module].YSSendMessage(message)
        End Function

        Public Sub Shutdown()
            RemoveHandler m_olApp.NewInspector, AddressOf OnNewInspector
            [Module].YSShutdown()
        End Sub

        ''' <summary>Pumps messages for that long, as Outlook does between the user's actions.</summary>
        Public Shared Sub Pump(milliseconds As Integer)
            Dim until As Date = Now.AddMilliseconds(milliseconds)
            Do
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(10)
            Loop While Now < until
        End Sub

        Public Overrides Sub YSSubscribeToItemEvent(subscriber As IModuleAPI, eventSelector As EventSelectorType, folderEntryId As String, folderStoreId As String)
            If Not m_itemOpenSubscribers.Contains(subscriber) Then m_itemOpenSubscribers.Add(subscriber)
        End Sub

        Public Overrides Sub YSDeleteFromOutlookFolder(folder As OlDefaultFolders, subject As String)
            m_olApp.Session.GetDefaultFolder(folder).Items.RemoveAll(Function(item) item.Subject = subject)
        End Sub

        Private Sub OutlookAction(buttonId As Integer)
            Dim items As New List(Of OutlookItem)
            If buttonId = 1 OrElse buttonId = 3 Then
                Dim selection As Selection = m_olApp.ActiveExplorer().Selection
                For index = 1 To selection.Count
                    items.Add(CType(selection(index), OutlookItem))
                Next
            ElseIf buttonId = 2 OrElse buttonId = 4 Then
                items.Add(CType(m_olApp.ActiveInspector.CurrentItem, OutlookItem))
            End If
            For Each item In items
                CType(If(buttonId <= 2, item.ReplyAll(), item.Reply()), OutlookItem).Display()
            Next
        End Sub

        Private Sub OnNewInspector(inspector As Inspector)
            [Module].YSInspectorOpen(inspector)
            Dim item As OutlookItem = CType(inspector.CurrentItem, OutlookItem)
            For Each subscriber In m_itemOpenSubscribers
                subscriber.YSItemEvent(EventSelectorType.esItemOpen, item, False, item.Parent.EntryID, item.Parent.StoreID)
            Next
        End Sub
    End Class

End Namespace
