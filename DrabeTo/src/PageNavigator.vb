Imports System.Windows
Imports System.Windows.Documents

''' <summary>
''' Cette classe est utilisée pour assurer la navigation dans l'application. La fonction principale est de remplacer la fonctionnalité principale de pages WPF originales
''' qui est la Frame car cette dernière ne permet pas de mettre à jour un projet par CLR. Cette classe est un wrapper autour de la frame avec les fonctionnalités permises
''' par CLR
''' <example>Cette classe remplace le classe NavigationService qui agit directement sur la Frame. Donc pour une implémentation basique, il suffit de remplacer l'objet nservice
''' par un objet issu de cette classe. Car en effet son implémentation est identique à celle de la classe NavigationService VB, et son fonctionnement est accepté par l'objet Frame.</example>
''' </summary>
Partial Public Class PageNavigator
    Private _loadingdone As Boolean = False
    Private _divedone As Boolean = False

    ''' <summary>
    ''' Liste des pages contenus dans la pile de page précédente
    ''' </summary>
    Private PreviousPages As New List(Of IPage)

    ''' <summary>
    ''' Liste des pages contenus dans la pile de page vidéo
    ''' </summary>
    Private PreviousVideoPages As New List(Of IPage)

    ''' <summary>
    ''' Menu plongée présent dans l'application
    ''' </summary>
    Friend DiveViewModel As DiveMenu_ViewModel

    ''' <summary>
    ''' Page courante qui doit être affichée dans la fenêtre principale
    ''' </summary>
    Private _currentpage As IPage

    ''' <summary>
    ''' Page courante qui doit être affichée dans la fenêtre video
    ''' </summary>
    Private _currentvideopage As IPage

    Private _exvidmenu As Boolean

    ''' <summary>
    ''' Fenêtre qui doit être rendu visible à l'utilisateur
    ''' </summary>
    Private _wndMain As WndMain_View

    ''' <summary>
    ''' Fenêtre externe éventuelle qui doit être rendu visible à l'utilisateur si l'option est cochée dans les paramètres
    ''' </summary>
    Private _wndVideo As WndExternalVideo_View

    ''' <summary>
    ''' View Model agissant sur la vue de la fenêtre principale
    ''' </summary>
    Private _wndMainVM As New WndMain_ViewModel

    ''' <summary>
    ''' View Model agissant sur la vue de la fenêtre vidéo
    ''' </summary>
    Private _wndVideoVM As New WndVideo_ViewModel
    Private _currentadorner As AdornerLayer  'Adorner actuellement convoqué dans l'application

    ''' <summary>
    ''' Retourne la fenêtre actuelle
    ''' </summary>
    Public ReadOnly Property WndMain As WndMain_View
        Get
            Return _wndMain
        End Get
    End Property

    ''' <summary>
    ''' Retourne la fenêtre vidéo
    ''' </summary>
    Public ReadOnly Property WndVideo As WndExternalVideo_View
        Get
            Return _wndVideo
        End Get
    End Property

    ''' <summary>
    ''' View Model agissant sur la vue de la fenêtre principale
    ''' </summary>
    Public ReadOnly Property WndMainVM As WndMain_ViewModel
        Get
            Return _wndMainVM
        End Get
    End Property

    ''' <summary>
    ''' View Model agissant sur la vue de la fenêtre externe vidéo
    ''' </summary>
    Public ReadOnly Property WndVideoVM As WndVideo_ViewModel
        Get
            Return _wndVideoVM
        End Get
    End Property

    ''' <summary>
    ''' Retourne la page actuellement affichée dans la fenêtre principale
    ''' </summary>
    Public ReadOnly Property CurrentPage As IPage
        Get
            Return _currentpage
        End Get
    End Property

    ''' <summary>
    ''' Retourne la page actuellement affichée dans la fenêtre vidéo
    ''' </summary>
    Public ReadOnly Property CurrentVideoPage As IPage
        Get
            Return _currentvideopage
        End Get
    End Property

    ''' <summary>
    ''' Retourne vrai si l'opération de rétropage est possible
    ''' </summary>
    Public ReadOnly Property CanNavigateBack() As Boolean
        Get
            Dim ret As Boolean
            If PreviousPages.Count > 0 Then
                ret = True
            Else
                ret = False
            End If

            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Retourne vrai si le menu vidéo est ouvert en externe
    ''' </summary>
    Public ReadOnly Property ExternalVideoMenu As Boolean
        Get
            Return _exvidmenu
        End Get
    End Property

    ''' <summary>
    ''' Adorner actuellement convoqué dans l'application
    ''' </summary>
    Public Property CurrentAdorner As AdornerLayer
        Get
            Return _currentadorner
        End Get
        Set(value As AdornerLayer)
            _currentadorner = value
        End Set
    End Property

    ''' <summary>
    ''' Affiche la fenêtre principale et conserve une autre page (par exemple le menu principal) comme page principale (CurrentPage)
    ''' </summary>
    ''' <param name="FirstPage"></param>
    Friend Sub ShowWindow(FirstPage As LoadingMenu_ViewModel)

        ' The window is built and shown only once; later calls return at once and ignore the
        ' page passed in, so the current page stays as it is.
        If _loadingdone = True Then
            Exit Sub
        Else

            'Conservation de la page actuellement affichée
            _currentpage = FirstPage

            'La propriété MainWindow de l'application est modifiée pour devenir la fenêtre wndMain
            _wndMain = New WndMain_View(WndMainVM)
            ' MainWindow is set before Show so that the application treats this window as its
            ' main one from the moment it appears.
            Application.Current.MainWindow = WndMain

            'La fenêtre WndMain est affichée à l'utilisateur
            WndMain.Show()

            'Ceci est une indication pour éviter que la fonction puisse être appelée une nouvelle fois par erreur ce qui émettrait une erreur.
            _loadingdone = True
        End If

    End Sub

    ''' <summary>
    ''' Prépare toutes les pages du menu plongée
    ''' </summary>
    Friend Sub ShowDiveMenu()
        DiveViewModel = New DiveMenu_ViewModel
    End Sub

    ''' <summary>
    ''' Affiche le tableau de bord plongée dans la fenêtre principale
    ''' </summary>
    Friend Sub ShowDive()
        ' Only the first call loads the dashboard and goes to the main menu; later calls do
        ' nothing.
        If _divedone = False Then
            WndMainVM.DiveDashboard = DiveDashboardProvider.GetDiveDashboard()
            NavigateMainMenu()
            _divedone = True
        End If
    End Sub

    ''' <summary>
    ''' This does nothing while the external video menu is already open. The main window is sent
    ''' back to the main menu, which clears its history, before the video window opens.
    ''' </summary>
    Friend Sub NavigateVideoExternal()
        If ExternalVideoMenu = False Then
            NavigateMainMenu()
            _exvidmenu = True
            _wndVideo = New WndExternalVideo_View(WndVideoVM)
            WndVideo.Show()
            ' After Show, the video window is moved 30 units left and 30 down from where it
            ' first opened.
            WndVideo.Left -= 30
            WndVideo.Top += 30
            _currentvideopage = New VidMenu_ViewModel
            _currentvideopage.UpdatePage()
            WndVideoVM.NotifyPropertyChanged(WndVideoVM.Page)
        End If
    End Sub

    ''' <summary>
    ''' The external flag is cleared first so that page updates below see the video menu as no
    ''' longer external.
    ''' </summary>
    Friend Sub CloseVideoWindow()
        _exvidmenu = False
        If CurrentVideoPage IsNot Nothing Then
            CurrentVideoPage.ClosePage()
            _currentvideopage = Nothing
        End If
        If TypeOf CurrentPage Is MainMenu_ViewModel Then
            CType(CurrentPage, MainMenu_ViewModel).NotifyPropertyChanged(NameOf(MainMenu_ViewModel.ExternalVideoMenu))
        End If
        ' DiveViewModel is only set by ShowDiveMenu, which has to run before this.
        DiveViewModel.UpdatePage()
    End Sub

    ''' <summary>
    ''' Navigue vers la page output et mémorise la page actuelle dans la pile de page non vidéo si l'option est cochée
    ''' </summary>
    ''' <param name="OutputPage"></param>
    Friend Sub NavigateMain(OutputPage As IPage, Optional Memorize As Boolean = False)
        ' A memorized page is pushed without being closed so that NavigateBack can show it
        ' again. Without Memorize, the current page is closed and cannot be returned to.
        If Memorize = True Then
            PreviousPages.Add(CurrentPage)
        Else
            If CurrentPage IsNot Nothing Then
                CurrentPage.ClosePage()
            End If
        End If
        _currentpage = OutputPage
        ' The page is refreshed before the view model is notified, so the main window shows
        ' the new page in its updated state.
        CurrentPage.UpdatePage()
        WndMainVM.NotifyPageChanged()
    End Sub

    ''' <summary>
    ''' The current page is closed, the last memorized page is refreshed and shown, and then it
    ''' is popped from the stack. With an empty stack this falls back to the main menu, which
    ''' also drops all history.
    ''' </summary>
    Friend Sub NavigateBack()
        If CanNavigateBack = True Then
            'La page actuelle est fermée
            CurrentPage.ClosePage()
            Dim LastPage = PreviousPages.Last
            LastPage.UpdatePage()
            _currentpage = LastPage
            'La page est supprimée de la pile précédente
            PreviousPages.Remove(LastPage)
            'Actualisation
            WndMainVM.NotifyPageChanged()
        Else
            NavigateMainMenu()
        End If
    End Sub

    Friend Sub ClearMain()
        ' Memorized pages stay open while they wait on the stack, so each one is closed here
        ' before the stack is emptied. The current page is not touched; the NavigateMain call
        ' that follows closes it.
        For Each i As IPage In PreviousPages
            i.ClosePage()
        Next
        PreviousPages.Clear()
    End Sub

    Private Sub ClearVideo()
        For Each i As IPage In PreviousVideoPages
            i.ClosePage()
        Next
        PreviousVideoPages.Clear()
    End Sub

    Friend Sub NavigateMainMenu()
        ClearMain()
        NavigateMain(New MainMenu_ViewModel, False)
    End Sub

    Friend Sub NavigateVideo()
        ' While the video menu is external, the existing window is restored and focused
        ' instead of navigating. Otherwise the main window shows a new video menu, and its
        ' history is kept.
        If ExternalVideoMenu = True Then
            If WndVideo.WindowState = WindowState.Minimized Then
                WndVideo.WindowState = WindowState.Normal
            End If
            WndVideo.Activate()
        Else
            NavigateMain(New VidMenu_ViewModel, False)
        End If
    End Sub

    ''' <summary>
    ''' The single DiveViewModel instance created by ShowDiveMenu is reused on every call, so
    ''' ShowDiveMenu has to have run first.
    ''' </summary>
    Friend Sub NavigateDive()
        ClearMain()
        NavigateMain(DiveViewModel, False)
    End Sub

End Class
