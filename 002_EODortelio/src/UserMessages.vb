' Holds fixed English strings for menus, dialog titles, file-dialog filters and warnings as public
' constants, so callers read them as UserMessages.Name with no instance. Because they are Const,
' each value is copied into the calling code when that code is compiled. Some entries are
' fragments rather than whole sentences: a few carry a leading or trailing space or a {0}
' placeholder and must be joined or formatted by the caller.
Imports System.Windows.Threading

''' <summary>
''' The text for all application custom messages is declared here
''' </summary>
Public Class UserMessages
    Public Const Actionvalidation As String = "Action validation"
    Public Const AddToBookmarks As String = "Add to Bookmarks"
    Public Const AddedToBookmarks As String = "Added to bookmarks"
    Public Const AddedToFavorites As String = "Added to favorites"
    Public Const AddPhraseToDictionary As String = "Add phrase to dictionary"
    ''' <summary>
    ''' Uses the description|pattern pair layout that .NET file dialogs expect in their Filter
    ''' property.
    ''' </summary>
    Public Const AllFiles As String = "All files (*.*)|*.*"
    Public Const Bookmarks As String = "Bookmarks"
    Public Const ClickTheCorrectlySpelledWordBelow As String = "Click the correctly spelled word below to replace the misspelled word"
    ''' <summary>
    ''' Brackets make the name an escaped identifier; callers still write UserMessages.Close.
    ''' </summary>
    Public Const [Close] As String = "Close"
    Public Const Copy As String = "Copy"
    Public Const Configuration As String = "Configuration"
    Public Const [Delete] As String = "Delete"
    Public Const DoYouWantToSaveQuotesInFiles As String = "Do you want to save quotes to files?"
    Public Const Edit As String = "Edit"
    Public Const ExistsInBookmarks As String = "Exists in bookmarks"
    Public Const ExistsInFavorites As String = "Exists in favorites"
    Public Const ExportPageToHTML As String = "Export page to .HTML"
    Public Const ExportPageToRTF As String = "Export page to .RTF"
    Public Const ExportPageToTXT As String = "Export page to .TXT"
    Public Const ExportSelectionToHTML As String = "Export selection to .HTML"
    Public Const ExportSelectionToRTF As String = "Export selection to .RTF"
    Public Const ExportSelectionToTXT As String = "Export selection to .TXT"
    ''' <summary>
    ''' Meant for String.Format, whose first argument replaces {0}.
    ''' </summary>
    Public Const HTTPSMessage As String = "By security reasons screenshots from secured {0} locations are not displayed"
    Public Const MSWordDocumentExperimental As String = "MS Word document (experimental feature)"
    Public Const Paste As String = "Paste"
    Public Const PinToBookmarkBar As String = "Pin to the Bookmark Bar"
    Public Const Print As String = "Print"
    Public Const PDFDocument As String = ".PDF document"
    Public Const PleaseEnterURL As String = "Please enter URL"
    Public Const Open As String = "Open"
    Public Const OpenFolderWithQuotesAndSavedFiles As String = "Open folder with quotes and saved files"
    Public Const OpenImageInNewTab As String = "Open image in new tab"
    Public Const QuoteSelection As String = "Quote selection"
    Public Const QuotesHaveBeenSavedTo As String = "Quotes have been saved to "                   ' Space at the end is intended
    Public Const References As String = "References"
    Public Const SaveImageAs As String = "Save image as:"
    Public Const SaveSelectionAs As String = "Save selection as:"
    Public Const SavePageAs As String = "Save page as:"
    Public Const ScreenshotThePage As String = "Screenshot page"
    Public Const SpellCheck As String = "Spell check:"
    Public Const ViewSource As String = "View source"
    ''' <summary>
    ''' The marked-source messages cover zero, one and more than two sources, and each asks for
    ''' exactly two.
    ''' </summary>
    Public Const Only1SourceIsMarked As String = "Only 1 source is marked. Please select 2 sources for parallel search."
    Public Const NoSourcesAreMarked As String = "No sources are marked. Please select 2 sources for parallel search."
    ''' <summary>
    ''' Starts with a space and holds no count, so the caller puts the number first: 3 &amp; this
    ''' gives "3 sources are marked. Please keep only 2 sources for parallel search."
    ''' </summary>
    Public Const sourcesAreMarkedPleaseKeepOnly2Sources As String = " sources are marked. Please keep only 2 sources for parallel search."
    ''' <summary>
    ''' Same zero, one and too-many set as above, worded for sources selected for parallel search
    ''' rather than marked.
    ''' </summary>
    Public Const NoSourcesForParallelSearchAreSelected As String = "No sources for parallel search are selected. Please select 2 sources for parallel search."
    Public Const Only1SourceForParallelSearchIsSelected As String = "Only 1 source for parallel search is selected. Please select 2 sources for parallel search."
    ''' <summary>
    ''' Also needs a leading count, as with sourcesAreMarkedPleaseKeepOnly2Sources.
    ''' </summary>
    Public Const sourcesForParallelSearchAreSelected As String = " sources for parallel search are selected. Please keep only 2 sources for parallel search."
    ''' <summary>
    ''' These two ask for a single source, for References lookups and for searching from the Address
    ''' Field.
    ''' </summary>
    Public Const PleaseSelectOnly1SourceToObtainReferences As String = "Please select only 1 source to obtain References."
    Public Const PleaseSelectOnly1SourceForSearchUsingAddress As String = "Please select only 1 source for search using the Address Field."
    ''' <summary>
    ''' Phrased as a yes-or-no question, which fits a YesNo button set.
    ''' </summary>
    Public Const ScheduledHomeGroupRefersToTheNonExistentConfiguration As String = "Scheduled Home Group refers to the non-existent Configuration. Do you wish to open a blank page instead?"
    Public Const FailedToSaveVisitedSite As String = "Failed to save Visited Site"

End Class
