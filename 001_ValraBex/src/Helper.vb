' Keeps process-wide shared settings and the enums that tag requests and status reports. The
' settings are the program name, paths, language, argument list and a window handle. Code
' elsewhere fills these fields and raises the shared Connection event through RaiseMyEvent. A
' handler reads which area (Messkeys) and which kind of request (ConnectionTypes) arrived, and
' answers through the ByRef AddData arguments. SoftFunctions uses the Messkeys names as section
' names in the language resource files.
Imports System.Drawing.Printing
Public Class Helper

	''' <summary>
	''' Help is 0 and the names after it count up from Writer = 1, so Print is 8; the explicit
	''' values from Cddb on skip 13. Because SoftFunctions turns these names into resource section
	''' names, renaming a member changes the section it reads.
	''' </summary>
	Public Enum Messkeys As Short
        'Common
        Help
        Writer = 1
        General
        Renamer
		Recorder
		Playback
		Playlist
        CDGrabber
        Print
        Cddb = 9
		Licensing = 10
		PictureViewer = 11
		FileManager = 12
		AudioEdit = 14
		SiteChecker = 15
		Media = 16
		MediaEdit = 17
		LottoFilters = 18
		WebTools = 19
		Games = 20
		Drawings = 21
		Lottery = 22
		Schedulers = 23
        FileManagerEditors = 24
        Analysis = 25
        Lyrics = 26
    End Enum

	Public Enum ConnectionTypes
		Ready = 1
		Status = 2
		ErrorStop = 3
		Info = 4
		ErrorExc = 5
		MessageOK = 8
		MessageExc = 9
		MessageInfo = 10
		MessageErr = 11
		Done = 12
		Cancel = 13
		Data = 14
		Progres = 15
	End Enum

	Public Enum BarInfoTypes
		Info = 4
		ErrorStop = 3
		ErrorExc = 5
		Status = 2
		Ready = 1
	End Enum

	Public Shared SoftName As String
	Public Shared SoftPath As String
	Public Shared DataPath As String
	Public Shared MyLang As String
	Public Shared ARGS As New List(Of String)
	Public Shared ProcessorHwnd As IntPtr

    Public Shared Event Connection(ByVal HpId As Messkeys, ByVal ID As ConnectionTypes, ByVal SIData1 As Object, ByVal SIData2 As Object, ByVal SIData3 As Object, ByVal SIData1Plus As String, ByVal SIData2Plus As String, ByVal SIData3Plus As String, ByVal PlainText As String, ByRef AddData As Object, ByRef AddData2 As Object)

	''' <summary>
	''' On Error Resume Next stops an exception thrown by a handler from reaching the caller;
	''' AddData and AddData2 carry back whatever the handlers assign to them.
	''' </summary>
	Protected Friend Shared Sub RaiseMyEvent(ByVal HpId As Messkeys, ByVal ID As ConnectionTypes, ByVal SIData1 As Object, ByVal SIData2 As Object, ByVal SIData3 As Object, ByVal SIData1Plus As String, ByVal SIData2Plus As String, ByVal SIData3Plus As String, ByVal PlainText As String, ByRef AddData As Object, ByRef AddData2 As Object)
        On Error Resume Next
        RaiseEvent Connection(HpId, ID, SIData1, SIData2, SIData3, SIData1Plus, SIData2Plus, SIData3Plus, PlainText, AddData, AddData2)
    End Sub

#If Not Mini Then
    ''' <summary>
    ''' NONE is 250 so it stays clear of the other members, which count up from MainPictureView = 0.
    ''' </summary>
    Public Enum MyFormsFocuses As Byte
		NONE = 250
		MainPictureView = 0
		Cryptography
		LinkEditor
		LinkValidator
		PlaylistBrowser
		FileViewerBrowser
		CDGrabber
		MainActiveBrowser
		FileViewTree
		MainTreeView
		AudioPlayerGrid
		VideoPlayerGrid
		PlaylistGrid
        Library_Album
        Library_Artist
        Library_Songs
        PlaylistDatabase
		DailyScheduler
		Scheduler
		Bookmarks
        MediaPlayer
        MediaScanner
        SmallPlayer_Browser
        SmallPlayer_Playlist
        Cddb
        CDCatalog_Tracks
        CDCatalog_CDs
        FullScreen
        PhotoAlbums
        Library_Browser
        PhotosBrowser
        RadioStation
        WeeklyScheduler
        PlaylisterWizard
        EasyPlaylistEditor
		DirectCreator
		PlaylistConventer
		PicturesConventer
		DrivesInfo
		FolderInformation
		MacrosEditor
		StartManager
		Synchronizer
		FTPClient
        FTPSites
        GeneralOptions
        TextEditor
        FileSearcher
        ArchiverOptions
        Renamer
        CopyMoveTo
        DictionariesManager
        LyricsEditor
        StatisticsPlayback
        SmallPlayer
    End Enum
#End If

End Class
