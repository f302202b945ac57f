/*
 * Fills the shared Messages.LibraryV2 text members with English or French wording for the library
 * feature: labels, menu entries, tooltips, confirmations, errors and progress lines.
 * SetTranslations takes a language code, picks one branch by exact string match and overwrites the
 * members one assignment at a time. Other code reads the texts from Messages.LibraryV2, so what it
 * sees changes only when this method runs. Many texts are composite-format templates with numbered
 * slots such as {0} and {1}, filled in elsewhere. SelectAll is built from PreviewTrackSlideNumber,
 * so inside each branch that pair has to stay in order.
 */
using System;
using System.Linq;

namespace LorviLin.Common.Language.EngineMessages
{
	/// <summary>
	/// Holds no state of its own. Every value it produces is stored in Messages.LibraryV2, so the
	/// texts live there and outlast each call to SetTranslations. Because the class is static, no
	/// instance is needed before calling it.
	/// </summary>
	public static class LibraryV2Messages
	{
		/// <summary>
		/// Overwrites the library texts for the given language. The match is exact and
		/// case-sensitive, so only "en" and "fr" change anything. Codes such as "EN", "fr-FR", an
		/// empty string or null all reach the default branch and leave every member as it was. For
		/// example, after SetTranslations("fr") followed by SetTranslations("de"), the texts are
		/// still French. The members change one by one during the call, so the set is consistent
		/// only after the call returns.
		/// </summary>
		public static void SetTranslations(string language)
		{
			// A switch on a string compares with ordinary string equality, which is ordinal and
			// case-sensitive, and sends a null argument to default rather than throwing. Each
			// language branch must end in break, because C# does not let one case fall through
			// into the next.
			switch (language)
			{
				// English branch. The order of these assignments does not matter, with one
				// exception: PreviewTrackSlideNumber must be set before SelectAll, which reads it.
				// A member assigned in the French branch but not here would keep its French text
				// after switching back to English. Keep the member lists of both branches in step.
				case "en":
					// The embedded \n splits the text into two lines wherever it is shown as-is.
					// The same convention is used throughout both branches for multi-line dialogs.
					Messages.LibraryV2.CacheCorrupted = "The library cache is corrupted.\nPlease restart Office to let LorviLin fix it.";
					Messages.LibraryV2.CacheCleared = "Library cache was deleted";
					Messages.LibraryV2.CacheClearedDescription = "Please restart Office to let LorviLin recreate it.";
					Messages.LibraryV2.PaneOutOfDate = "Something went wrong.\nPlease try again or reopen the library pane.";
					// The Settings texts are short validation and status messages. The ones ending
					// in ": " leave room for the offending value to be appended right after the
					// colon.
					Messages.LibraryV2.Settings.NameMustBeNotEmpty = "Name must not be empty";
					// Ends with a colon and a space, so appending the duplicate name directly
					// reads naturally. For example, appending "Shared" gives "Name must be unique:
					// Shared".
					Messages.LibraryV2.Settings.NameMustBeUnique = "Name must be unique: ";
					Messages.LibraryV2.Settings.PathMustBeNotEmpty = "Path must not be empty";
					Messages.LibraryV2.Settings.PathMustBeUnique = "Path must be unique: ";
					// Like the other "must be" messages ending in ": ", this text has no slot. The
					// invalid path is expected to follow it as plain concatenation, not through
					// formatting.
					Messages.LibraryV2.Settings.PathMustBeValid = "Path must be valid: ";
					// Has two slots: {0} is the inner path and {1} the outer one. Formatting it
					// with "C:\Lib\Sub" and "C:\Lib" gives "Path 'C:\Lib\Sub' is contained in
					// 'C:\Lib'".
					Messages.LibraryV2.Settings.PathIsContainedInAnother = "Path '{0}' is contained in '{1}'";
					// The single {0} slot takes the path that was rejected. It is quoted with
					// single quotes, matching PathIsContainedInAnother.
					Messages.LibraryV2.Settings.PathIsLibraryCacheParent = "'{0}' is invalid because it contains the library cache";
					// The six Tooltip texts from here down describe access states of a library,
					// one text per state icon named in the member. They have no slots, so they can
					// be shown as-is.
					Messages.LibraryV2.Settings.TooltipBarredCloud = "The connection with this library is currently down, but a local copy of its content is accessible";
					Messages.LibraryV2.Settings.TooltipGreenTick = "You can access this library, but you cannot edit it";
					Messages.LibraryV2.Settings.TooltipGreenKey = "Administrator: you can access and edit this library";
					Messages.LibraryV2.Settings.TooltipRedKey = "Administrator: you can access this library, but you cannot edit it";
					Messages.LibraryV2.Settings.TooltipLock = "You do not have the rights to access this library";
					Messages.LibraryV2.Settings.TooltipRedCross = "This library does not exist or is inaccessible";
					// Plain sentence with no slot. It is shown as a notice rather than as a
					// validation error.
					Messages.LibraryV2.Settings.DefaultLibraryActivated = "No library configured, default library is displayed.";
					Messages.LibraryV2.Insert.InsertFromLibrary = "Insert from library";
					// Each CouldNotInsert text below carries one {0} slot for the name of the item
					// that failed. The wording differs only by item kind, so the caller picks the
					// member that matches the kind.
					Messages.LibraryV2.Insert.CouldNotInsertShape = "Could not insert shape {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertSlideDeck = "Could not insert slide deck {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertWorkbook = "Could not insert workbook {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertSheetDeck = "Could not insert sheet deck {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertDocument = "Could not insert document {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertText = "Could not insert text {0}.";
					// Unlike the other CouldNotInsert texts, this one says the object cannot be
					// inserted "here". It still uses a single {0} slot for the object's name.
					Messages.LibraryV2.Insert.CouldNotInsertDrawingObject = "The drawing object {0} cannot be inserted here.";
					// {0} takes the limit itself. Formatting with 50 gives "Please select fewer
					// than 50 elements."
					Messages.LibraryV2.Insert.CannotInsertMoreThanXItems = "Please select fewer than {0} elements.";
					Messages.LibraryV2.Insert.CannotInsertDifferentTypesOfItems = "Please select items of the same type.";
					Messages.LibraryV2.Insert.TablesCanOnlyBeInsertedInPowerPoint = "Tables can only be inserted in PowerPoint.";
					// The pieces are all constants, so they join at compile time into one string.
					// Adjacent pieces merge: "inaccessible.\r" + "\n" + "\r\n" becomes
					// "inaccessible.\r\n\r\n", a CRLF line break followed by a blank line. That
					// separates the intro, the name block and the path block. {0} is the slide
					// name, {1} the slide path and {2} the publication moment. The text between
					// double asterisks is marked for bold in Markdown-style rendering.
					Messages.LibraryV2.Insert.LinkedSlideSourceUnavailable =
						"This Slide was linked to a library Slide that has been deleted, moved or is inaccessible.\r"
						+ "\n"
						+ "\r\n"
						+ "**Original Slide Name:** "
						+ "\n"
						+ "{0}\r"
						+ "\n"
						+ "\r\n"
						+ "**Original Slide Path:** "
						+ "\n"
						+ "{1}.\r"
						+ "\n"
						+ "\r\n"
						+ "The present version is the one from the moment the linked deck was published ({2}) and is possibly outdated.";
					// "\n" + "\n" yields one blank line between the warning and the advice. The
					// trailing space after "available." is kept ahead of those breaks, and the
					// text has no slots.
					Messages.LibraryV2.Insert.LinkedSlideSourceUnavailableWarning =
						"The inserted slides were linked to library elements that are no longer available. "
						+ "\n"
						+ "\n"
						+ "Please check that the content is up-to-date.";
					// Both insert-and-resize refusals are fixed sentences naming one unsupported
					// target each: grouped shapes here, SmartArt below.
					Messages.LibraryV2.Insert.CannotInsertAndResizeOnGroupedShape = "Insert and resize does not work on grouped shapes.";
					Messages.LibraryV2.Insert.CannotInsertAndResizeOnSmartArt = "Insert and resize does not work on SmartArts.";
					// The first four Publish errors each take the affected file or path in {0}.
					// For example, FileInUse formatted with "deck.pptx" gives "deck.pptx is being
					// used by another user. Please try again in a moment."
					Messages.LibraryV2.Publish.FileInUse = "{0} is being used by another user. Please try again in a moment.";
					Messages.LibraryV2.Publish.NetworkPathNotFound = "The network path {0} was not found. Please check your connection.";
					Messages.LibraryV2.Publish.NoPermission = "You don't have the necessary permissions to publish in {0}.";
					Messages.LibraryV2.Publish.FileCorrupted = "{0} seems corrupted, if the issue persists, delete it manually and retry.";
					// {0} is the publish limit. Formatting with 100 gives "For performance issues,
					// you cannot publish more than 100 items."
					Messages.LibraryV2.Publish.CannotPublishMoreThanXItems = "For performance issues, you cannot publish more than {0} items.";
					Messages.LibraryV2.Publish.MaxNumberOfItemReached = "For performance issues, you cannot add additional items to this presentation. Please remove existing items or create a new presentation.";
					Messages.LibraryV2.Publish.ShapeMustNotBePlaceHolderWithoutText = "A placeholder without text cannot be added to the library.";
					Messages.LibraryV2.Publish.CannotGroupAndInsert = "LorviLin failed to group the selected objects. They cannot be inserted in the library.";
					Messages.LibraryV2.Publish.PleaseSelectASingleItem = "Please select a single item.";
					Messages.LibraryV2.Publish.WarningBeforeOverwriteTitle = "Overwrite confirmation";
					// {0} is the existing item, {1} who modified it and {2} how long ago. The You
					// member below fits {1} when the current user made the change: formatting with
					// "deck.pptx", "you" and "3 days" gives "deck.pptx already exists (modified by
					// you 3 days ago)." followed by a blank line and the question.
					Messages.LibraryV2.Publish.WarningBeforeOverwriteMessage = "{0} already exists (modified by {1} {2} ago).\n\nConfirm overwrite?";
					// Lowercase because it sits mid-sentence when used as the modifier in
					// WarningBeforeOverwriteMessage.
					Messages.LibraryV2.Publish.You = "you";
					Messages.LibraryV2.Publish.NoPublishableSlides = "No slide in the selection is relevant for publication.";
					// The "\n\n" puts the list of ignored object kinds in its own paragraph after
					// a blank line.
					Messages.LibraryV2.Publish.NoPublishableShapes = "No object in the selection is relevant for publication.\n\nIgnored objects: empty placeholders, tables, spreadsheets, title placeholders, footers and headers.";
					Messages.LibraryV2.Publish.NoCompatibleShapeSelected = "The selected objects cannot be published.\n\nUnsupported types: empty placeholders, spreadsheets, OLE objects or grouped shapes containing tables.";
					// {1} is placed directly before {2} with no space between them. ByLastEditor
					// ends in a space, so it fits there. With {1} = "by X " and {2} = "5 minutes",
					// the text reads "It was modified by X 5 minutes ago." With {1} empty, it
					// reads "It was modified 5 minutes ago." {0} is the item name.
					Messages.LibraryV2.Publish.CacheOutOfDateRestartPane = "Your local copy of {0} is out of date. It was modified {1}{2} ago.\n\nPlease reopen the library pane before retrying.";
					// Uses four slots. {1} again abuts the next word ("{1}and"), so it takes
					// either an empty string or text ending in a space such as ByLastEditor. {0}
					// and {3} both name a file and {2} is a duration, e.g. "The file deck.pptx is
					// being edited simultaneously by X and has been for 2 minutes."
					Messages.LibraryV2.Publish.TempFileFoundRestartPane = "The file {0} is being edited simultaneously {1}and has been for {2}.\nPlease reopen the library pane before retrying.\n\nIf the issue still persists for several minutes, please try to delete {3} manually.";
					// The trailing space is part of the value, so the result can be dropped
					// straight into the {1} slots of CacheOutOfDateRestartPane and
					// TempFileFoundRestartPane.
					Messages.LibraryV2.Publish.ByLastEditor = "by {0} ";
					Messages.LibraryV2.Publish.CannotAddSheetsToProtectedWorkbook = "No new sheets can be added to this file because it has a protected structure.";
					Messages.LibraryV2.Publish.SomeLinksExist = "The sheets you are about to publish contain links.\nThese links will probably fail to update.";
					Messages.LibraryV2.Publish.SomeSheetsAreProtected = "Some of the selected sheets are protected. Please remove protection before publishing.";
					// Trailing ellipsis written as three dots marks an ongoing step. The same form
					// is used for the Synchronization progress texts.
					Messages.LibraryV2.Publish.UploadingContent = "Uploading content...";
					Messages.LibraryV2.Publish.CanOnlyPublishFloatingPicturesInWord = "Please select a floating object (LorviLin does not yet support publishing objects in line with text).";
					Messages.LibraryV2.Publish.CrossReferencesWillBeMarkedAsInvalid = "The published slides contain cross-references. These cross-references won't work in the library (your presentation will be left untouched).";
					// Both window titles take the target folder or item in {0}: Publish for new
					// content, Replace for overwriting.
					Messages.LibraryV2.Publish.PublishWindow.PublishSlidesIn = "Publish slides in {0}";
					Messages.LibraryV2.Publish.PublishWindow.ReplaceSlidesIn = "Replace slides in {0}";
					Messages.LibraryV2.Publish.PublishWindow.PublishIndividually = "Publish individually";
					Messages.LibraryV2.Publish.PublishWindow.PublishAsDeck = "Publish as a deck";
					// Singular and plural forms of the same checkbox label. The caller chooses
					// between them by slide count.
					Messages.LibraryV2.Publish.PublishWindow.LinkSlideToItsSource = "Link slide to its source";
					Messages.LibraryV2.Publish.PublishWindow.LinkSlideToTheirSources = "Link slides to their sources";
					Messages.LibraryV2.Publish.PublishWindow.Publish = "Publish";
					Messages.LibraryV2.Publish.PublishWindow.SlideCannotBeLinked = "A linked slide must come from the library";
					// Two variants of the lock option, with and without pushing updates. The
					// tooltip below describes the combined variant.
					Messages.LibraryV2.Publish.PublishWindow.LockSlidesPushUpdates = "Lock slides and push updates";
					Messages.LibraryV2.Publish.PublishWindow.LockSlides = "Lock slides";
					Messages.LibraryV2.Publish.PublishWindow.LockSlidesPushUpdatesTooltip = "Prevent any changes to the content and formatting, except the slide title. If the slide is later replaced in the library, the user will receive a notification to update it. It is not possible to lock cover, agenda, section and subsection divider slides.";
					Messages.LibraryV2.Publish.PublishWindow.UnlockInformation = "Some slides are locked and hence automatically linked to their source in the library.\nIf you do not want them to be locked and linked, please unlock them manually before publishing them.";
					Messages.LibraryV2.Publish.PublishWindow.ForbiddenToLockInPowerPoint2013 = "The lock slides feature is not compatible with PowerPoint 2013. Please update to 2016 or newer.";
					// A plain two-slot counter: {0} is the position, {1} the total. Formatting
					// with 2 and 7 gives "2 of 7".
					Messages.LibraryV2.Publish.PublishWindow.PreviewTrackSlideNumber = "{0} of {1}";
					// Read at run time from the member set on the line above, so the result still
					// contains both slots: "Select All ({0} of {1})". Formatting later with 3 and
					// 7 gives "Select All (3 of 7)". If this line were moved above the previous
					// one, SelectAll would embed whatever PreviewTrackSlideNumber held before this
					// call, possibly the other language.
					Messages.LibraryV2.Publish.PublishWindow.SelectAll = "Select All (" + Messages.LibraryV2.Publish.PublishWindow.PreviewTrackSlideNumber + ")";
					Messages.LibraryV2.Publish.PublishWindow.UntitledSlide = "Untitled slide";
					Messages.LibraryV2.Publish.PublishWindow.NameAlreadyExists = "This name is already used in this folder. Keep it only if you want to overwrite the existing document.";
					Messages.LibraryV2.Publish.PublishWindow.UnlockableWarning = "Some slides, such as the cover slide, agenda slide, section and subsection divider slides, will not be locked.";
					// The ReplaceWindow texts label the replace dialog. The tooltip explains the
					// effect of the push-outdated option.
					Messages.LibraryV2.Publish.ReplaceWindow.Replace = "Replace";
					Messages.LibraryV2.Publish.ReplaceWindow.PushOutdatedWarning = "Push outdated warning";
					Messages.LibraryV2.Publish.ReplaceWindow.PushOutdatedWarningTooltip = "Users will get a warning that the slide has been updated when they run the Slide Check.";
					// Adding and Removing are verbs meant for the {0} slot of ProcessFile and
					// ProcessDummyFile.
					Messages.LibraryV2.Synchronization.Adding = "Adding";
					Messages.LibraryV2.Synchronization.Removing = "Removing";
					// {0} is the action, {1} and {2} the file position and total, and {3} the file
					// name. For example, "Adding", 3, 10 and "deck.pptx" give "Adding file 3/10:
					// deck.pptx". ProcessDummyFile is the same line without the name.
					Messages.LibraryV2.Synchronization.ProcessFile = "{0} file {1}/{2}: {3}";
					Messages.LibraryV2.Synchronization.ProcessDummyFile = "{0} file {1}/{2}";
					// {0} is the folder being walked, {1} and {2} the file position and total.
					// Formatting with "Decks", 4 and 20 gives "Parsing Decks (file 4/20)".
					Messages.LibraryV2.Synchronization.ParsingFolderDetail = "Parsing {0} (file {1}/{2})";
					Messages.LibraryV2.Synchronization.ParsingFolder = "Parsing files in {0}...";
					Messages.LibraryV2.Synchronization.LookingForNewContent = "Looking for new content...";
					Messages.LibraryV2.Synchronization.LoadingContent = "Loading library content";
					// From here the UI group holds pane labels, context-menu entries and their
					// tooltips. Members named CtxMenu are the entry captions, and the matching
					// Tooltip members hold the longer explanations.
					Messages.LibraryV2.UI.PaneName = "Library";
					Messages.LibraryV2.UI.SavedSearchesTabName = "Saved Searches";
					Messages.LibraryV2.UI.TxtNoLibrarySetup = "Your library has not been set up";
					Messages.LibraryV2.UI.TxtNoLibraryAccessible = "Unable to access libraries.";
					Messages.LibraryV2.UI.TxtSetItUpManually = "Set it up manually";
					Messages.LibraryV2.UI.TxtCheckLibWithIT = "Contact your IT department to get the necessary permissions.";
					// The sentence ends open after "contact" with no punctuation. It reads
					// complete only when more text is shown right after it.
					Messages.LibraryV2.UI.TxtContactSupport = "If the libraries are still not accessible after 48 hours, please contact";
					Messages.LibraryV2.UI.OpenSettings = "Open Settings";
					Messages.LibraryV2.UI.SearchPlaceHolder = "Search";
					Messages.LibraryV2.UI.SearchPlaceHolderBrandfetch = "Search Brandfetch";
					Messages.LibraryV2.UI.MostUsedContent = "Most used content";
					Messages.LibraryV2.UI.EnterNewItemName = "Please enter new item name";
					Messages.LibraryV2.UI.Rename = "Rename";
					Messages.LibraryV2.UI.EnterNewFolderName = "Please enter new folder name";
					Messages.LibraryV2.UI.NewFolder = "New Folder";
					// {0} is the item that could not be renamed because it changed since the pane
					// last loaded it.
					Messages.LibraryV2.UI.ItemIsOutdated = "{0} has been modified and cannot be renamed. Please wait for the synchronization and try again.";
					// Fallback title used for an item that has no name of its own.
					Messages.LibraryV2.UI.ItemDefaultTitle = "Unnamed item";
					Messages.LibraryV2.UI.BtnAdd = "Add library";
					Messages.LibraryV2.UI.TooltipAddLibrary = "Retrieve content available in another location.";
					Messages.LibraryV2.UI.LibraryName = "Library name";
					Messages.LibraryV2.UI.LibraryPath = "Library path";
					Messages.LibraryV2.UI.TooltipPath = "LorviLin library pane will display all content found in this folder.";
					Messages.LibraryV2.UI.CtxMenuPublish = "Publish";
					// The five CtxMenuPublish texts below are short captions for the Publish
					// entries, one per content kind. The full meaning is in the matching
					// TooltipPublish members further down.
					Messages.LibraryV2.UI.CtxMenuPublishCurrentWorkbook = "Current workbook";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSheetsAsDeck = "Selected sheets as a sheet deck";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSheetsIndividually = "Selected sheets individually";
					Messages.LibraryV2.UI.CtxMenuPublishCurrentDocument = "Current document";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedText = "Selected text";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedShapes = "Selected objects";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSlidesAsDeck = "Selected slides as a deck";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSlidesIndividually = "Selected slides individually";
					// The parenthesised note is part of the caption, so it appears in the menu
					// itself.
					Messages.LibraryV2.UI.CtxMenuRegenerateSlides = "Regenerate slides (Integrators only)";
					// Ends with a single ellipsis character rather than three dots, unlike the
					// progress texts.
					Messages.LibraryV2.UI.CtxMenuAdvancedPublish = "Advanced publish…";
					Messages.LibraryV2.UI.CtxMenuRenameMoveDelete = "Rename, move or delete";
					Messages.LibraryV2.UI.CtxMenuShowInExplorer = "Display in file explorer";
					Messages.LibraryV2.UI.CtxMenuShowInCache = "Display in cache";
					Messages.LibraryV2.UI.CtxMenuCreateNewFolder = "New folder";
					// The CtxMenuAdd captions publish into an existing item. Their explanations
					// are the TooltipAdd members further down.
					Messages.LibraryV2.UI.CtxMenuAddShape = "Publish selected objects";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSlidesAsDeck = "Publish selected slides as a deck";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSlidesIndividually = "Publish selected slides individually";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSheetsAsDeck = "Publish selected sheets";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSheetsIndividually = "Publish selected sheets individually";
					Messages.LibraryV2.UI.CtxMenuAddWorkbook = "Publish selected workbook";
					Messages.LibraryV2.UI.CtxMenuAddDocument = "Publish current document";
					Messages.LibraryV2.UI.CtxMenuAddText = "Publish selected text";
					// Tooltips on the insert actions. The \n separates the main hint from the
					// multi-selection tip that several of them share.
					Messages.LibraryV2.UI.TooltipInsertElement = "You can also insert using drag and drop.\nIf you selected multiple items, press enter to insert them all at once.";
					Messages.LibraryV2.UI.TooltipInsertWorkbook = "Inserted workbook will open in a new window.\nIf you selected multiple items, press enter to insert them all at once.";
					Messages.LibraryV2.UI.TooltipInsertDocument = "Inserted document will open in a new window.\nIf you selected multiple items, press enter to insert them all at once.";
					Messages.LibraryV2.UI.TooltipInsertShapeInMask = "Insert object in master to have it appear on all slides.\nIf the object is already found on the slide master, it will be removed.";
					Messages.LibraryV2.UI.TooltipInsertResizeShape = "Resize the element to fit the selected object or slide.";
					Messages.LibraryV2.UI.TooltipInsertAndResizeSlides = "Insert and resize slides to match the dimensions of the current presentation.";
					Messages.LibraryV2.UI.TooltipInsertIntoNewPresentation = "Create a new presentation and insert the slides";
					Messages.LibraryV2.UI.CtxMenuInsertAndResizeSlides = "Insert and resize";
					Messages.LibraryV2.UI.CtxMenuInsertOrRemoveFromMaster = "Insert/remove from master";
					Messages.LibraryV2.UI.CtxMenuOpenAsNewPresentation = "Open as a new presentation";
					// The Tooltip variants of the favorite captions omit the "(🛠)" suffix that the
					// menu captions on the next two lines carry.
					Messages.LibraryV2.UI.CtxMenuAddAsFavoriteTooltip = "Add to my favorites";
					Messages.LibraryV2.UI.CtxMenuRemoveFromFavoritesTooltip = "Remove from my favorites";
					// The "(🛠)" suffix is literal text and shows in the caption.
					Messages.LibraryV2.UI.CtxMenuAddAsFavorite = "Add to my favorites (🛠)";
					Messages.LibraryV2.UI.CtxMenuRemoveFromFavorites = "Remove from my favorites (🛠)";
					Messages.LibraryV2.UI.CtxMenuDelete = "Delete";
					Messages.LibraryV2.UI.CtxMenuRename = "Rename";
					// The CtxMenuEdit and CtxMenuReplace entries replace a library item with the
					// current selection. Each one pairs with a TooltipEdit member further down.
					Messages.LibraryV2.UI.CtxMenuEditShape = "Replace with selected object";
					Messages.LibraryV2.UI.CtxMenuReplaceSlides = "Replace with selected slides…";
					Messages.LibraryV2.UI.CtxMenuViewSuggestions = "View suggestions";
					Messages.LibraryV2.UI.CtxMenuSuggestSlides = "Suggest a change";
					Messages.LibraryV2.UI.CtxMenuViewSourceSlides = "View source slides";
					Messages.LibraryV2.UI.CtxMenuViewDependentSlides = "View dependent slides";
					Messages.LibraryV2.UI.CtxMenuEditWorkbook = "Replace with current workbook";
					Messages.LibraryV2.UI.CtxMenuEditDocument = "Replace with current document";
					Messages.LibraryV2.UI.CtxMenuEditRange = "Replace with current selection";
					Messages.LibraryV2.UI.CtxMenuEditSheetDeck = "Replace with selected sheets";
					// The captions from here to CtxMenuText label content-type filter choices.
					// They are single nouns so they fit a short menu.
					Messages.LibraryV2.UI.CtxMenuFilterByContentType = "Content type";
					Messages.LibraryV2.UI.CtxMenuShape = "Object";
					Messages.LibraryV2.UI.CtxMenuSlide = "Slide";
					Messages.LibraryV2.UI.CtxMenuTemplate = "Template";
					Messages.LibraryV2.UI.CtxMenuWorkbook = "Workbook";
					Messages.LibraryV2.UI.CtxMenuSheet = "Sheet";
					Messages.LibraryV2.UI.CtxMenuDocument = "Document";
					Messages.LibraryV2.UI.CtxMenuText = "Text";
					// The tag entries pair a caption with a tooltip. The ellipsis in
					// CtxMenuManageTags marks an entry that opens a window.
					Messages.LibraryV2.UI.CtxMenuTags = "Tags";
					Messages.LibraryV2.UI.CtxMenuManageTags = "Manage Tags...";
					Messages.LibraryV2.UI.CtxMenuManageTagsTooltip = "Add or remove tags from this item";
					Messages.LibraryV2.UI.CtxMenuNotifyUsers = "Notify users";
					Messages.LibraryV2.UI.TooltipNotifyUsers = "Send an update notification to all library users";
					Messages.LibraryV2.UI.CtxMenuChooseSlidesToInsert = "Choose slides to insert";
					Messages.LibraryV2.UI.ToolTipChooseSlidesToInsert = "Select the slides to insert into your presentation";
					// The three slide-state tooltips describe locked, source and linked slides.
					// They have no slots.
					Messages.LibraryV2.UI.TooltipLockedSlide = "This slide is locked. You will only be able to modify the title of the slide.";
					Messages.LibraryV2.UI.TooltipSourceSlide = "This slide serves as a source slide. If you replace it, all decks containing a link to this slide will be modified.";
					Messages.LibraryV2.UI.TooltipLinkedSlide = "This is a linked slide. If you want to modify it, please modify the source slide.";
					Messages.LibraryV2.UI.NotificationConfirm = "An update notification has been sent.";
					Messages.LibraryV2.UI.TooltipShowNotifications = "Display notifications";
					Messages.LibraryV2.UI.TooltipDeleteNotification = "Delete notification";
					Messages.LibraryV2.UI.CtxMenuNotifications = "Notifications";
					// The notification texts start in lowercase, so they can follow a label or
					// prefix mid-line.
					Messages.LibraryV2.UI.NotificationItemUpdated = "an item has been updated";
					Messages.LibraryV2.UI.NotificationReplacementSuggestion = "a replacement suggestion has been submitted";
					Messages.LibraryV2.UI.AcceptedReplacementSuggestion = "your replacement suggestion has been accepted";
					// {0} is a duration such as "3 days", giving "3 days ago". The French text
					// puts the slot after the words ("il y a {0}"), so the whole template is
					// translated rather than built by concatenation.
					Messages.LibraryV2.UI.NotificationDateMessage = "{0} ago";
					// These labels end in ": " so a value can be appended directly, e.g. "user: "
					// followed by the user's name.
					Messages.LibraryV2.UI.NotificationUserLabel = "user: ";
					Messages.LibraryV2.UI.NotificationItemLabel = "item: ";
					Messages.LibraryV2.UI.NotificationAdminLabel = "admin: ";
					Messages.LibraryV2.UI.MarkAsReadButton = "Mark all as Read";
					Messages.LibraryV2.UI.NoNotifications = "No notifications";
					Messages.LibraryV2.UI.TooltipSearch = "Search for content in any library";
					Messages.LibraryV2.UI.TooltipPublishCurrentWorkbook = "Publish the current workbook in the selected folder.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSheetsAsDeck = "Publish the selected sheets in the selected folder.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSheetsIndividually = "Publish the selected sheets in the selected folder individually.";
					Messages.LibraryV2.UI.TooltipPublishCurrentDocument = "Publish the current document in the selected folder.";
					Messages.LibraryV2.UI.TooltipPublishSelectedText = "Publish the selected text in the selected folder.";
					// The \n moves the note about skipped objects onto its own line below the main
					// sentence.
					Messages.LibraryV2.UI.TooltipPublishSelectedShapesFromPresentation = "Publish the selected objects. If several slides are selected, all the objects contained in these slides will be published.\nIrrelevant objects, like empty placeholders will not be published.";
					Messages.LibraryV2.UI.TooltipPublishSelectedShapesFromDocument = "Publish each of the selected objects individually.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSlidesAsDeck = "The selected slides will be added to the library as a single element.\nThe slides can later be inserted in one click.";
					// The longest tooltip in this group, split into two lines with \n. It has no
					// slots.
					Messages.LibraryV2.UI.TooltipPublishSelectedSlidesAsLinkedDeck = "Some of the slides you selected are present individually in the library.\nBy publishing as a linked deck, those slides will always reflect their individual library version instead of the one present in the deck at the time it was published.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSlidesIndividually = "One element will be added to the library for each of the selected slides.";
					Messages.LibraryV2.UI.TooltipRegenerateSlides = "Regenerate all slides using current presentation slide master";
					Messages.LibraryV2.UI.TooltipAdvancedPublish = "Publish linked decks and locked slides";
					Messages.LibraryV2.UI.TooltipDisplayInExplorer = "Use the file explorer to rename, move or delete folders and files.";
					Messages.LibraryV2.UI.TooltipShowInCache = "Use the file explorer to inspect cache.";
					// The list is built from "\n- " lines inside one string, after a blank line
					// made by "\n\n". Each entry is one kind of object that is not published.
					Messages.LibraryV2.UI.TooltipAddShape = "Publish the selected objects in an existing presentation.\nUse the Selection pane to adjust their names before publishing.\n\nThe following objects will not be published:\n- footers,\n- objects contained in table of contents slides,\n- title text boxes,\n- hidden objects,\n- objects containing OLE links,\n- empty placeholders.";
					Messages.LibraryV2.UI.TooltipAddSelectedSheetsAsDeck = "Publish the selected sheets alongside those already existing.";
					Messages.LibraryV2.UI.TooltipAddSelectedSheetsIndividually = "Publish each of the selected sheets alongside those already existing.";
					Messages.LibraryV2.UI.TooltipCannotAddWorkbook = "Publishing a workbook in an existing file is not supported.";
					Messages.LibraryV2.UI.TooltipCannotAddDocument = "Publishing a document in an existing file is not supported.";
					Messages.LibraryV2.UI.TooltipAddText = "Publish the selected text in an existing file.";
					Messages.LibraryV2.UI.TooltipEditShape = "Replace this object with the selected object.";
					Messages.LibraryV2.UI.TooltipEditSlides = "Replace these slides with the selected slides.";
					Messages.LibraryV2.UI.TooltipViewSuggestions = "View replacement suggestions submitted by end-users.";
					Messages.LibraryV2.UI.TooltipSuggestSlides = "Suggest to the library administrators to replace this item by your selected slides.";
					Messages.LibraryV2.UI.TooltipEditWorkbook = "Replace this workbook with the current workbook.";
					Messages.LibraryV2.UI.TooltipEditSheetDeck = "Replace these worksheets with the selected worksheets.";
					Messages.LibraryV2.UI.TooltipEditDocument = "Replace this document with the current document.";
					Messages.LibraryV2.UI.TooltipEditRange = "Replace this text with the current selection.";
					// A singular/plural pair sharing the {0} count slot. The caller picks the
					// form: 1 gives "1 item found" and 12 gives "12 items found".
					Messages.LibraryV2.UI.TextItemCountPanePlural = "{0} items found";
					Messages.LibraryV2.UI.TextItemCountPaneSingular = "{0} item found";
					Messages.LibraryV2.UI.TooltipFilterByContentType = "Filter by content type";
					Messages.LibraryV2.UI.WarningBeforeDeleteTitle = "Please confirm deletion";
					// Single-item and multi-item deletion confirmations. In the multi-item text,
					// {0} is the count, so 4 gives "Please confirm deletion of 4 items.".
					Messages.LibraryV2.UI.WarningBeforeDeleteMessage = "Please confirm deletion of {0}.\nThis action cannot be undone. ";
					Messages.LibraryV2.UI.WarningBeforeMultipleDeleteMessage = "Please confirm deletion of {0} items.\nThis action cannot be undone. ";
					Messages.LibraryV2.UI.WarningBeforeEditTitle = "Please confirm replacement";
					// {0} is the item being replaced. The second line warns that the action is
					// final.
					Messages.LibraryV2.UI.WarningBeforeEditMessage = "Please confirm replacement of {0}.\nThis action cannot be undone. ";
					// Each refusal pairs a body text with a Title member that heads the same
					// dialog.
					Messages.LibraryV2.UI.AdminActionImpossibleWhileSyncing = "Library is synchronizing.\nPlease retry in a few seconds";
					Messages.LibraryV2.UI.AdminActionImpossibleWhileSyncingTitle = "Synchronization in progress";
					Messages.LibraryV2.UI.AdminActionImpossibleWithoutIndexer = "Library is locked by another process. Please close all Office applications and try again.";
					Messages.LibraryV2.UI.AdminActionImpossibleWithoutIndexerTitle = "Library is locked";
					// Tooltips naming the count shown per content kind. They have no slots.
					Messages.LibraryV2.UI.TooltipNumberOfShapes = "Number of objects";
					Messages.LibraryV2.UI.TooltipNumberOfSlides = "Number of slides";
					Messages.LibraryV2.UI.TooltipNumberOfWorkbooks = "Number of workbooks";
					Messages.LibraryV2.UI.TooltipNumberOfSheets = "Number of sheets";
					Messages.LibraryV2.UI.TooltipNumberOfDocuments = "Number of documents";
					Messages.LibraryV2.UI.TooltipNumberOfTexts = "Number of texts";
					Messages.LibraryV2.UI.TooltipDemoCheckBox = "Display/hide this library";
					// {0} is the folder name. The \n places the possible cause on its own line.
					Messages.LibraryV2.UI.FolderCouldNotBeCreated = "Folder {0} could not be created.\nThis might be caused by insufficient administration permissions.";
					// Two adjacent slots separated by a space: {0} is the count and {1} a noun.
					// ItemSingular or ItemPlural fits {1}, so 1 and "item" give "delete 1 item",
					// and 5 and "items" give "delete 5 items".
					Messages.LibraryV2.UI.ConfirmNodeDeletion = "This action will delete {0} {1} and cannot be undone.\n\nConfirm deletion?";
					Messages.LibraryV2.UI.ItemSingular = "item";
					Messages.LibraryV2.UI.ItemPlural = "items";
					Messages.LibraryV2.UI.ConfirmNodeDeletionTitle = "Confirm deletion";
					Messages.LibraryV2.UI.FolderNotDeleted = "Folder was not entirely deleted";
					// {0} is the name of the library whose rules the files do not match.
					Messages.LibraryV2.UI.FolderContainsUnrecognizedFiles = "This folder contains files which are not recognized by the {0} library.";
					Messages.LibraryV2.UI.OpenInFileExplorer = "Open in file explorer";
					Messages.LibraryV2.UI.CtxMenuNodeDelete = "Delete";
					Messages.LibraryV2.UI.TooltipFolderDelete = "Delete all files and subfolders contained in this folder";
					Messages.LibraryV2.UI.TooltipLeafDelete = "Delete this file";
					Messages.LibraryV2.UI.CtxMenuInsertInCurrentWorkbook = "Insert in current workbook";
					Messages.LibraryV2.UI.TooltipInsertInCurrentWorkbook = "If you selected multiple items, press enter to insert them all at once.";
					Messages.LibraryV2.UI.TooltipEmptyFolder = "This folder is empty and will not be displayed to the users";
					// {0} is the signed-in account, and the colon ends the line as a label.
					Messages.LibraryV2.UI.LoggedInSharePointAs = "Logged in SharePoint as {0}:";
					Messages.LibraryV2.UI.LogOut = "Log out";
					// The escaped \" put literal quotation marks around {0}, the destination
					// folder. Formatting with "Archive" gives "Move folder to "Archive"?".
					Messages.LibraryV2.UI.ConfirmFolderDragAndDrop = "Move folder to \"{0}\"?";
					Messages.LibraryV2.UI.ConfirmFileDragAndDrop = "Move item to \"{0}\"?";
					Messages.LibraryV2.UI.ConfirmDragAndDropTitle = "Confirm move";
					Messages.LibraryV2.UI.GoBackToLibrary = "Go back to Library";
					Messages.LibraryV2.UI.ReplacementSuggestion = "Replacement Suggestion";
					Messages.LibraryV2.UI.Original = "Original";
					// A singular/plural pair chosen by the caller from the number of suggestions.
					Messages.LibraryV2.UI.SuggestionsSingular = "Suggestion";
					Messages.LibraryV2.UI.SuggestionsPlural = "Suggestions";
					// Labels ending in ": " that take a value appended directly after them.
					Messages.LibraryV2.UI.User = "User: ";
					Messages.LibraryV2.UI.Date = "Date: ";
					Messages.LibraryV2.UI.Approve = "Approve";
					Messages.LibraryV2.UI.Reject = "Reject";
					Messages.LibraryV2.UI.InsertIntoCurrentPresentation = "Insert into current presentation";
					Messages.LibraryV2.UI.SuggestAReplacement = "Suggest a change";
					// {0} is the item name, shown in literal quotes. The "\n\n" puts a blank line
					// before the request for context.
					Messages.LibraryV2.UI.AboutToSuggestReplacingItem = "You are about to suggest replacing \"{0}\" by the selected slides.\n\nPlease provide some context:";
					Messages.LibraryV2.UI.PleaseExplainYourRequest = "Please detail your request";
					Messages.LibraryV2.UI.Send = "Send";
					Messages.LibraryV2.UI.SuggestionAlreadyProcessed = "Suggestion was already processed";
					Messages.LibraryV2.UI.SuggestionHasBeenSubmitted = "Your suggestion has been submitted to the library administrators";
					Messages.LibraryV2.UI.RequestHasBeenSent = "Your request has been sent to your IT team. They will come back to you as soon as possible.";
					// Plain error sentences with no slots. They are shown when library paths or
					// the email to an administrator fail.
					Messages.LibraryV2.UI.LibraryMismatchErrorMessage = "One or several libraries were not found among the libraries provided by your administrator. Please check the paths in your library settings.";
					Messages.LibraryV2.UI.EmailNotSentErrorMessage = "We were unable to email your admin, please try again. If the problem persists, contact support.";
					// {0} is the slide or deck whose source or dependent slides are listed.
					Messages.LibraryV2.UI.SourceSlidesOf = "Source slides of {0}";
					Messages.LibraryV2.UI.DependentSlidesOf = "Dependent slides of {0}";
					Messages.LibraryV2.UI.AddedToMyFavorites = "Added to My Favorites tab";
					Messages.LibraryV2.UI.GoToFavoriteTab = "Go to My Favorites";
					// The ManageTagsWindow texts label the tag dialog.
					Messages.LibraryV2.ManageTagsWindow.Title = "Manage Tags";
					Messages.LibraryV2.ManageTagsWindow.Cancel = "Cancel";
					// The three Placeholder parts read in order as one hint: "Add a new tag (" +
					// "Enter" + " to confirm)" gives "Add a new tag (Enter to confirm)". The
					// spaces belong to the outer parts, so the middle part is the key name alone.
					Messages.LibraryV2.ManageTagsWindow.PlaceholderBeginning = "Add a new tag (";
					Messages.LibraryV2.ManageTagsWindow.PlaceholderMiddle = "Enter";
					Messages.LibraryV2.ManageTagsWindow.PlaceholderEnd = " to confirm)";
					// {0} is the number of selected items. 6 gives "Tags will be assigned to 6
					// items."
					Messages.LibraryV2.ManageTagsWindow.TagsWillBeAssignedToXxItems = "Tags will be assigned to {0} items.";
					// The LinkedSlideSourceOperation texts warn before replacing or deleting a
					// slide that other decks link to. ConfirmationTitle heads those dialogs.
					Messages.LibraryV2.LinkedSlideSourceOperation.ConfirmationTitle = "Warning";
					// The constant pieces join at compile time into one string that uses only \n
					// breaks. Each lone "\n" piece adds a blank line between the warning, the
					// "Why?" block, the suggestion and the final question.
					Messages.LibraryV2.LinkedSlideSourceOperation.ReplaceSourceSlideWithDeckConfirmation =
						"The slide you are about to replace is linked into other library decks.\n"
						+ "If you replace this slide with a deck (as you currently are) you will break the other decks linked to this library slide.\n"
						+ "\n"
						+ "Why?\n"
						+ "Our linked slides feature does not allow decks to be linked into other decks.\n"
						+ "Only individual slides can be linked into other decks in the library.\n"
						+ "\n"
						+ "Suggestion:\nYou could add each of your current selection as individual slides in the library and insert those as linked slides into the other presentations.\n"
						+ "\n"
						+ "Do you confirm the replacement?";
					// The ReplaceAnyway and DeleteAnyway captions confirm the action despite the
					// warning in the matching confirmation text.
					Messages.LibraryV2.LinkedSlideSourceOperation.ReplaceAnyway = "Replace anyway";
					Messages.LibraryV2.LinkedSlideSourceOperation.DeleteSourceSlideConfirmation = "The library slide you are about to delete is linked into other library decks.\nAfter the deletion, the links that referenced this slide will be broken.\nDo you confirm the deletion?";
					// {0} is the number of items about to be deleted.
					Messages.LibraryV2.LinkedSlideSourceOperation.DeleteXxItemsIncludingSourceSlideConfirmation = "You are about to delete {0} items, some of which are linked into other library decks.\nAfter the deletion, the links that referenced these slides will be broken.\nDo you confirm the deletion?";
					Messages.LibraryV2.LinkedSlideSourceOperation.DeleteAnyway = "Delete anyway";
					Messages.LibraryV2.SavedSearches.NoSavedSearchesYetTitle = "No saved searches yet";
					// The escaped quotes show the button name in quotation marks inside the hint.
					Messages.LibraryV2.SavedSearches.NoSavedSearchesYetDescription = "Use the \"Save Search\" button to bookmark your most common filters.";
					Messages.LibraryV2.SavedSearches.SaveSearch = "Save search";
					Messages.LibraryV2.SavedSearches.SaveSearchInputBoxTitle = "Save search";
					Messages.LibraryV2.SavedSearches.SaveSearchInputBoxDescription = "Name your search";
					Messages.LibraryV2.SavedSearches.SearchSuccessfullySaved = "Search successfully saved";
					Messages.LibraryV2.SavedSearches.SearchSuccessfullySavedDescription = "You can find it in the Saved Searches tab";
					Messages.LibraryV2.SavedSearches.YourSavedSearches = "Your saved searches";
					Messages.LibraryV2.SavedSearches.Rename = "Rename";
					Messages.LibraryV2.SavedSearches.RenameSearch = "Rename search";
					Messages.LibraryV2.SavedSearches.EnterNewName = "Please enter a new search name.";
					Messages.LibraryV2.SavedSearches.SearchNameAlreadyExists = "A search with the same name already exists.";
					Messages.LibraryV2.SavedSearches.Delete = "Delete";
					Messages.LibraryV2.SavedSearches.ConfirmSearchDeletionWindowTitle = "Delete search";
					// {0} is the saved search's name, shown in literal quotes.
					Messages.LibraryV2.SavedSearches.ConfirmSearchDeletionDetails = "You are about to delete saved search \"{0}\".\nAre you sure you wish to proceed?";
					Messages.LibraryV2.SavedSearches.ContentNoLongerAvailable = "This content is no longer available. Please check with your administrator.";
					Messages.LibraryV2.SavedSearches.ActionButtonLabel = "Save";
					// The FavoritesPane texts fill the favorites tab. The "(🛠)" suffix in the
					// title matches the favorite menu captions above.
					Messages.LibraryV2.FavoritesPane.TitlePane = "My Favorites (🛠)";
					Messages.LibraryV2.FavoritesPane.NoFavoritesYet = "No favorites yet";
					Messages.LibraryV2.FavoritesPane.NoFavoritesYetDescription = "Add favorites with the star icon.";
					Messages.LibraryV2.FavoritesPane.GoToMyLibrary = "Go to my library";
					// Required to end the English branch, since C# does not allow falling into the
					// French case.
					break;
				// French branch, assigning the same members as the English one but partly in a
				// different order. Only PreviewTrackSlideNumber before SelectAll matters. Texts
				// follow French typography, with a space before colons and question marks, so
				// labels end in " : " rather than ": ".
				case "fr":
					Messages.LibraryV2.CacheCorrupted = "Le cache de la bibliothèque est corrompu.\nVeuillez redémarrer Office afin qu'LorviLin puisse le réparer.";
					Messages.LibraryV2.CacheCleared = "Le cache de la bibliothèque a été vidé";
					Messages.LibraryV2.CacheClearedDescription = "Veuillez redémarrer Office pour qu'LorviLin le recrée.";
					Messages.LibraryV2.PaneOutOfDate = "LorviLin a rencontré une erreur.\nVeuillez réessayer ou redémarrer le panneau des bibliothèques.";
					Messages.LibraryV2.Settings.NameMustBeNotEmpty = "Le nom ne doit pas être vide";
					// As in English, the trailing " : " leaves room for the duplicate value to be
					// appended, e.g. "Le nom doit être unique : Shared".
					Messages.LibraryV2.Settings.NameMustBeUnique = "Le nom doit être unique : ";
					Messages.LibraryV2.Settings.PathMustBeNotEmpty = "Le chemin ne doit pas être vide";
					Messages.LibraryV2.Settings.PathMustBeUnique = "Le chemin doit être unique : ";
					Messages.LibraryV2.Settings.PathMustBeValid = "Le chemin doit être valide : ";
					// Same two slots as the English text: {0} is the inner path and {1} the
					// containing one.
					Messages.LibraryV2.Settings.PathIsContainedInAnother = "Le chemin '{0}' est contenu dans '{1}'";
					Messages.LibraryV2.Settings.PathIsLibraryCacheParent = "'{0}' est invalide car il contient le cache de la bibliothèque";
					Messages.LibraryV2.Settings.TooltipBarredCloud = "La connexion avec la bibliothèque est actuellement désactivée, mais vous pouvez toujours accéder à une copie locale de son contenu";
					Messages.LibraryV2.Settings.TooltipGreenTick = "Vous avez accès à cette bibliothèque, sans les droits de modification";
					Messages.LibraryV2.Settings.TooltipGreenKey = "Administrateur : vous avez accès et vous pouvez modifier cette bibliothèque";
					Messages.LibraryV2.Settings.TooltipRedKey = "Administrateur : vous avez accès à cette bibliothèque, mais vous ne pouvez pas la modifier";
					Messages.LibraryV2.Settings.TooltipLock = "Vous n'avez pas les droits pour accéder à cette bibliothèque";
					Messages.LibraryV2.Settings.TooltipRedCross = "Cette bibliothèque n'existe pas ou est inaccessible";
					Messages.LibraryV2.Settings.DefaultLibraryActivated = "En l’absence de bibliothèque configurée, la bibliothèque par défaut est affichée.";
					Messages.LibraryV2.Insert.InsertFromLibrary = "Insérer à partir de la bibliothèque";
					// Each French CouldNotInsert text keeps the single {0} slot of its English
					// counterpart, so the caller formats both languages the same way.
					Messages.LibraryV2.Insert.CouldNotInsertShape = "Impossible d'insérer l'objet {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertSlideDeck = "Impossible d'insérer le jeu de diapositive {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertWorkbook = "Impossible d'insérer le classeur {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertSheetDeck = "Impossible d'insérer le jeu de feuilles {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertDocument = "Impossible d'insérer le document {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertText = "Impossible d'insérer le texte {0}.";
					Messages.LibraryV2.Insert.CouldNotInsertDrawingObject = "L'objet dessin {0} ne peut pas être inséré ici.";
					Messages.LibraryV2.Insert.CannotInsertMoreThanXItems = "Veuillez sélectionner moins de {0} éléments.";
					Messages.LibraryV2.Insert.CannotInsertDifferentTypesOfItems = "Veuillez sélectionner des éléments du même type.";
					Messages.LibraryV2.Insert.TablesCanOnlyBeInsertedInPowerPoint = "Les tableaux ne peuvent être insérés qu'à partir de PowerPoint.";
					// Joined at compile time like the English text: "inaccessible.\r" + "\n" +
					// "\r\n" gives a CRLF break plus a blank line between blocks. Here the bold
					// labels are followed directly by the line break, with no space before it. The
					// slots keep the English meaning: {0} name, {1} path, {2} publication moment.
					Messages.LibraryV2.Insert.LinkedSlideSourceUnavailable =
						"Cette diapositive est liée à une diapositive de la bibliothèque qui a été supprimée, déplacée ou qui est inaccessible.\r"
						+ "\n"
						+ "\r\n"
						+ "**Nom de la diapositive originale :**"
						+ "\n"
						+ "{0}\r"
						+ "\n"
						+ "\r\n"
						+ "**Chemin de la diapositive originale :**"
						+ "\n"
						+ "{1}.\r"
						+ "\n"
						+ "\r\n"
						+ "La version actuelle correspond à celle de la publication du jeu de diapositives liées ({2}) qui est potentiellement obsolète";
					// Spread over several literals. The trailing spaces inside "disponibles " and
					// "inaccessibles. " keep the joined words apart, and "\n" + "\n" makes the
					// blank line before the advice.
					Messages.LibraryV2.Insert.LinkedSlideSourceUnavailableWarning =
						"Le jeu de diapositives inséré était lié à des diapositives de la bibliothèque qui ne sont plus disponibles "
						+ "car elle ont été supprimées, déplacées ou sont inaccessibles. "
						+ "\n"
						+ "\n"
						+ "Vérifiez que ces diapositives correspondent bien à votre besoin "
						+ "ou contactez l'administrateur de la bibliothèque pour valider que vous avez bien la dernière version.";
					Messages.LibraryV2.Insert.CannotInsertAndResizeOnGroupedShape = "Insérer et redimensionner ne fonctionne pas sur les formes groupées.";
					Messages.LibraryV2.Insert.CannotInsertAndResizeOnSmartArt = "Insérer et redimensionner ne fonctionne pas sur les SmartArts.";
					// The French Publish errors keep {0} for the affected file or path, matching
					// the English slots.
					Messages.LibraryV2.Publish.FileInUse = "{0} est en cours d'utilisation par un autre utilisateur. Veuillez réessayer plus tard.";
					Messages.LibraryV2.Publish.NetworkPathNotFound = "Le chemin réseau {0} est introuvable. Veuillez vérifier votre connexion.";
					Messages.LibraryV2.Publish.NoPermission = "Vous ne disposez pas des autorisations requises pour publier dans {0}.";
					Messages.LibraryV2.Publish.FileCorrupted = "{0} semble corrompu, si le problème persiste, veuillez supprimer le fichier et recommencer.";
					Messages.LibraryV2.Publish.CannotPublishMoreThanXItems = "Pour des raisons de performances, vous ne pouvez pas publier plus de {0} éléments.";
					Messages.LibraryV2.Publish.MaxNumberOfItemReached = "Pour des raisons de performances, vous ne pouvez pas ajouter d'éléments supplémentaires à cette présentation. Veuillez supprimer un élément existant ou créer une nouvelle présentation.";
					Messages.LibraryV2.Publish.ShapeMustNotBePlaceHolderWithoutText = "Un espace réservé sans texte ne peut pas être ajouté à la bibliothèque.";
					Messages.LibraryV2.Publish.CannotGroupAndInsert = "Ces objets ne peuvent pas être groupés. Impossible de les ajouter à la bibliothèque.";
					Messages.LibraryV2.Publish.PleaseSelectASingleItem = "Veuillez sélectionner un unique élément.";
					Messages.LibraryV2.Publish.WarningBeforeOverwriteTitle = "Confirmation de remplacement";
					// The word order changes but the slot numbers do not: {1} is still the
					// modifier and {2} the duration. With "vous" from You and "3 jours", the text
					// reads "modifié par vous il y a 3 jours".
					Messages.LibraryV2.Publish.WarningBeforeOverwriteMessage = "{0} existe déjà (modifié par {1} il y a {2}).\n\nConfirmez-vous le remplacement?";
					// Lowercase for the same reason as in English: it fills {1} mid-sentence.
					Messages.LibraryV2.Publish.You = "vous";
					Messages.LibraryV2.Publish.NoPublishableSlides = "La sélection ne contient pas de diapositives pertinentes à publier.";
					Messages.LibraryV2.Publish.NoPublishableShapes = "La sélection ne contient pas d'objets pertinents à publier.\nTypes ignorés: zone de texte vide, tableau, onglet Excel, zones de titre, en-têtes et pieds de page.";
					Messages.LibraryV2.Publish.NoCompatibleShapeSelected = "Les objets sélectionnés ne peuvent pas être publiés dans la bibliothèque.\n\nTypes non supportés: zone de texte vide, onglet Excel, objet OLE ou objets groupés contenant des tableaux.";
					// {1} again abuts the next word ("{1}il y a"). The French ByLastEditor, "par
					// {0} ", ends in a space, giving "modifiée par X il y a 5 minutes". An empty
					// {1} gives "modifiée il y a 5 minutes".
					Messages.LibraryV2.Publish.CacheOutOfDateRestartPane = "Votre version locale de {0} n'est plus valide. Elle a été modifiée {1}il y a {2}.\n\nVeuillez redémarrer le panneau des bibliothèques et réessayer.";
					// Keeps the four English slots: {1} sits directly before "depuis", so it takes
					// an empty string or text ending in a space. {0} and {3} name the file and {2}
					// is the duration.
					Messages.LibraryV2.Publish.TempFileFoundRestartPane = "le fichier {0} est en cours d'édition {1}depuis {2}.\n\nVeuillez redémarrer le panneau des bibliothèques et réessayer.\n\nSi le problème persiste pendant plusieurs minutes, veuillez essayer de supprimer {3} manuellement.";
					// The trailing space lets the result sit directly in front of the next word in
					// the two templates above.
					Messages.LibraryV2.Publish.ByLastEditor = "par {0} ";
					Messages.LibraryV2.Publish.CannotAddSheetsToProtectedWorkbook = "Impossible de rajouter des feuilles à ce fichier car sa structure est protégée.";
					Messages.LibraryV2.Publish.SomeLinksExist = "Des liens existent dans les feuilles que vous allez publier.\nCes liens risquent d'être supprimés.";
					Messages.LibraryV2.Publish.SomeSheetsAreProtected = "Certaines des feuilles sélectionnées sont protégées. Veuillez retirer la protection avant de publier.";
					Messages.LibraryV2.Publish.UploadingContent = "Publication du contenu...";
					Messages.LibraryV2.Publish.CanOnlyPublishFloatingPicturesInWord = "LorviLin ne permet pas de publier ce type d'objet. Veuillez sélectionner un objet non aligné avec le texte.";
					Messages.LibraryV2.Publish.CrossReferencesWillBeMarkedAsInvalid = "les diapositives publiées contiennent des renvois. Ces renvois ne fonctionneront pas dans la bibliothèque.";
					Messages.LibraryV2.Publish.PublishWindow.PublishSlidesIn = "Publier les diapositives dans {0}";
					Messages.LibraryV2.Publish.PublishWindow.ReplaceSlidesIn = "Remplacer les diapositives dans {0}";
					Messages.LibraryV2.Publish.PublishWindow.PublishIndividually = "Publier individuellement";
					Messages.LibraryV2.Publish.PublishWindow.PublishAsDeck = "Publier en tant que présentation";
					Messages.LibraryV2.Publish.PublishWindow.LinkSlideToItsSource = "Lier la diapositive à sa source";
					Messages.LibraryV2.Publish.PublishWindow.LinkSlideToTheirSources = "Lier les diapositives à leurs sources";
					Messages.LibraryV2.Publish.PublishWindow.Publish = "Publier";
					Messages.LibraryV2.Publish.PublishWindow.SlideCannotBeLinked = "Une diapositive liée doit provenir de la bibliothèque";
					Messages.LibraryV2.Publish.PublishWindow.LockSlidesPushUpdates = "Verrouiller les diapositives et notifier en cas de mise à jour";
					Messages.LibraryV2.Publish.PublishWindow.LockSlides = "Verrouiller les diapositives";
					Messages.LibraryV2.Publish.PublishWindow.LockSlidesPushUpdatesTooltip = "Empêchez toute modification du contenu et de la mise en forme, à l'exception du titre de la diapositive. Si la diapositive est remplacée ultérieurement dans la bibliothèque, l'utilisateur recevra une notification pour la mettre à jour. Il n'est pas possible de verouiller les diapositives de couverture, d'agenda et les diapositives de section et de sous-section.";
					Messages.LibraryV2.Publish.PublishWindow.UnlockInformation = "Certaines diapositives sont verrouillées et donc automatiquement liées à leur source dans la bibliothèque.\nSi vous ne souhaitez pas qu'elles soient verrouillées et liées, veuillez les déverrouiller manuellement avant de les publier.";
					Messages.LibraryV2.Publish.PublishWindow.ForbiddenToLockInPowerPoint2013 = "La fonction de verrouillage des diapositives n'est pas compatible avec PowerPoint 2013. Veuillez mettre à jour vers la version 2016 ou une plus récente.";
					// French counter "{0} sur {1}": 2 and 7 give "2 sur 7".
					Messages.LibraryV2.Publish.PublishWindow.PreviewTrackSlideNumber = "{0} sur {1}";
					// Reads the French counter set on the line above, giving "Tout sélectionner
					// ({0} sur {1})". Its position after PreviewTrackSlideNumber is what keeps
					// French text inside the French label.
					Messages.LibraryV2.Publish.PublishWindow.SelectAll = "Tout sélectionner (" + Messages.LibraryV2.Publish.PublishWindow.PreviewTrackSlideNumber + ")";
					Messages.LibraryV2.Publish.PublishWindow.UntitledSlide = "Diapositive sans titre";
					Messages.LibraryV2.Publish.PublishWindow.NameAlreadyExists = "Ce nom est déjà utilisé dans ce dossier. Si vous procédez, il remplacera le document existant.";
					Messages.LibraryV2.Publish.PublishWindow.UnlockableWarning = "Certaines diapositives telles que les diapositives de couverture, d'agenda, de section et de sous-section ne seront pas verrouillées";
					Messages.LibraryV2.Publish.ReplaceWindow.Replace = "Remplacer";
					Messages.LibraryV2.Publish.ReplaceWindow.PushOutdatedWarning = "Avertir de la mise à jour";
					Messages.LibraryV2.Publish.ReplaceWindow.PushOutdatedWarningTooltip = "Les utilisateurs seront avertis que la diapositive a été mise à jour lorsqu'ils lanceront le Slide Check.";
					// The French verbs fill {0} of ProcessFile, producing lines such as "Ajout du
					// fichier 3/10: deck.pptx".
					Messages.LibraryV2.Synchronization.Adding = "Ajout";
					Messages.LibraryV2.Synchronization.Removing = "Suppression";
					Messages.LibraryV2.Synchronization.ProcessFile = "{0} du fichier {1}/{2}: {3}";
					Messages.LibraryV2.Synchronization.ProcessDummyFile = "{0} du fichier {1}/{2}";
					// Same slots as the English text: {0} is the folder, {1} and {2} the file
					// position and total.
					Messages.LibraryV2.Synchronization.ParsingFolderDetail = "Parcours de {0} (fichier {1}/{2})";
					Messages.LibraryV2.Synchronization.ParsingFolder = "Parcours des fichiers de {0}...";
					Messages.LibraryV2.Synchronization.LookingForNewContent = "Recherche de nouveaux contenus...";
					Messages.LibraryV2.Synchronization.LoadingContent = "Chargement du contenu de la bibliothèque";
					Messages.LibraryV2.UI.PaneName = "Bibliothèque";
					Messages.LibraryV2.UI.SavedSearchesTabName = "Recherches";
					Messages.LibraryV2.UI.TxtNoLibrarySetup = "Votre bibliothèque n'est pas encore configurée";
					Messages.LibraryV2.UI.TxtNoLibraryAccessible = "Impossible d'accéder aux bibliothèques.";
					Messages.LibraryV2.UI.TxtSetItUpManually = "Configurez-la manuellement";
					Messages.LibraryV2.UI.TxtCheckLibWithIT = "Contactez votre département IT afin d'obtenir les autorisations requises.";
					// Like the English text, it ends open after "contacter", so it needs the text
					// shown after it to read complete.
					Messages.LibraryV2.UI.TxtContactSupport = "Si les bibliothèques ne sont toujours pas accessibles après 48 heures, veuillez contacter";
					Messages.LibraryV2.UI.OpenSettings = "Accéder aux paramètres";
					Messages.LibraryV2.UI.SearchPlaceHolder = "Rechercher";
					Messages.LibraryV2.UI.SearchPlaceHolderBrandfetch = "Recherche Brandfetch";
					Messages.LibraryV2.UI.MostUsedContent = "Contenu le plus utilisé";
					Messages.LibraryV2.UI.EnterNewItemName = "Veuillez renseigner le nouveau nom";
					Messages.LibraryV2.UI.Rename = "Renommer";
					Messages.LibraryV2.UI.EnterNewFolderName = "Veuillez renseigner le nom du nouveau dossier";
					Messages.LibraryV2.UI.NewFolder = "Nouveau dossier";
					Messages.LibraryV2.UI.ItemIsOutdated = "{0} a été modifié et ne peut pas être renommé. Veuillez attendre la fin de la synchronisation et réessayer.";
					Messages.LibraryV2.UI.ItemDefaultTitle = "Élément sans titre";
					Messages.LibraryV2.UI.BtnAdd = "Ajouter une bibliothèque";
					Messages.LibraryV2.UI.TooltipAddLibrary = "Récupérer du contenu disponible depuis un autre emplacement.";
					Messages.LibraryV2.UI.LibraryName = "Nom de la bibliothèque";
					Messages.LibraryV2.UI.LibraryPath = "Emplacement de la bibliothèque";
					Messages.LibraryV2.UI.TooltipPath = "La bibliothèque LorviLin affichera tout le contenu trouvé dans ce dossier.";
					Messages.LibraryV2.UI.CtxMenuPublish = "Publier";
					Messages.LibraryV2.UI.CtxMenuPublishCurrentWorkbook = "Classeur actif";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSheetsAsDeck = "Feuilles sélectionnées";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSheetsIndividually = "Feuilles sélectionnées individuellement";
					Messages.LibraryV2.UI.CtxMenuPublishCurrentDocument = "Document actif";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedText = "Texte sélectionné";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedShapes = "Objets sélectionnés";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSlidesAsDeck = "Diapositives sélectionnées";
					Messages.LibraryV2.UI.CtxMenuPublishSelectedSlidesIndividually = "Diapositives sélectionnées individuellement";
					Messages.LibraryV2.UI.CtxMenuRegenerateSlides = "Régénérer les diapositives (seulement pour les intégrateurs)";
					Messages.LibraryV2.UI.CtxMenuAdvancedPublish = "Publication avancée…";
					Messages.LibraryV2.UI.CtxMenuRenameMoveDelete = "Renommer, déplacer ou supprimer";
					Messages.LibraryV2.UI.CtxMenuShowInExplorer = "Afficher dans l'explorateur";
					Messages.LibraryV2.UI.CtxMenuShowInCache = "Afficher dans le cache";
					Messages.LibraryV2.UI.CtxMenuCreateNewFolder = "Nouveau dossier";
					Messages.LibraryV2.UI.CtxMenuAddShape = "Publier les objets sélectionnés";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSlidesAsDeck = "Publier les diapositives sélectionnées";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSlidesIndividually = "Publier les diapositives sélectionnées individuellement";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSheetsAsDeck = "Publier les feuilles sélectionnées";
					Messages.LibraryV2.UI.CtxMenuAddSelectedSheetsIndividually = "Publier les feuilles sélectionnées individuellement";
					Messages.LibraryV2.UI.CtxMenuAddWorkbook = "Publier le classeur actif";
					Messages.LibraryV2.UI.CtxMenuAddDocument = "Publier le documents actif";
					Messages.LibraryV2.UI.CtxMenuAddText = "Publier le texte sélectionné";
					Messages.LibraryV2.UI.CtxMenuInsertAndResizeSlides = "Insérer et redimensionner";
					Messages.LibraryV2.UI.CtxMenuInsertOrRemoveFromMaster = "Insérer/retirer du masque";
					Messages.LibraryV2.UI.CtxMenuOpenAsNewPresentation = "Ouvrir en tant que nouvelle présentation";
					Messages.LibraryV2.UI.CtxMenuAddAsFavoriteTooltip = "Ajouter à mes favoris";
					Messages.LibraryV2.UI.CtxMenuRemoveFromFavoritesTooltip = "Retirer de mes favoris";
					// The "(🛠)" suffix is kept in the French captions, while the tooltip variants
					// above omit it as in English.
					Messages.LibraryV2.UI.CtxMenuAddAsFavorite = "Ajouter à mes favoris (🛠)";
					Messages.LibraryV2.UI.CtxMenuRemoveFromFavorites = "Retirer de mes favoris (🛠)";
					Messages.LibraryV2.UI.CtxMenuDelete = "Supprimer";
					Messages.LibraryV2.UI.CtxMenuRename = "Renommer";
					Messages.LibraryV2.UI.CtxMenuEditShape = "Remplacer par l'objet sélectionné";
					Messages.LibraryV2.UI.CtxMenuReplaceSlides = "Remplacer par les diapositives sélectionnées…";
					Messages.LibraryV2.UI.CtxMenuViewSuggestions = "Voir les suggestions";
					Messages.LibraryV2.UI.CtxMenuSuggestSlides = "Suggérer un changement";
					Messages.LibraryV2.UI.CtxMenuViewSourceSlides = "Voir les diapositives sources";
					Messages.LibraryV2.UI.CtxMenuViewDependentSlides = "Voir les diapositives dépendantes";
					Messages.LibraryV2.UI.CtxMenuEditWorkbook = "Remplacer par le classeur actif";
					Messages.LibraryV2.UI.CtxMenuEditSheetDeck = "Remplacer par les feuilles sélectionnées";
					Messages.LibraryV2.UI.CtxMenuEditDocument = "Remplacer par le document actif";
					Messages.LibraryV2.UI.CtxMenuEditRange = "Remplacer par la sélection actuelle";
					Messages.LibraryV2.UI.CtxMenuFilterByContentType = "Type de contenu";
					Messages.LibraryV2.UI.CtxMenuShape = "Objet";
					Messages.LibraryV2.UI.CtxMenuSlide = "Diapositive";
					Messages.LibraryV2.UI.CtxMenuTemplate = "Template";
					Messages.LibraryV2.UI.CtxMenuWorkbook = "Classeur";
					Messages.LibraryV2.UI.CtxMenuSheet = "Feuille";
					Messages.LibraryV2.UI.CtxMenuDocument = "Document";
					Messages.LibraryV2.UI.CtxMenuText = "Texte";
					Messages.LibraryV2.UI.CtxMenuTags = "Étiquettes";
					Messages.LibraryV2.UI.CtxMenuManageTags = "Gérer les étiquettes...";
					Messages.LibraryV2.UI.CtxMenuManageTagsTooltip = "Ajouter ou supprimer des étiquettes à cet élément";
					Messages.LibraryV2.UI.CtxMenuNotifyUsers = "Notifier les utilisateurs";
					Messages.LibraryV2.UI.TooltipNotifyUsers = "Envoyer une notification de mise à jour à tous les utilisateurs de la bibliothèque";
					Messages.LibraryV2.UI.CtxMenuChooseSlidesToInsert = "Choisir les diapositives à insérer";
					Messages.LibraryV2.UI.ToolTipChooseSlidesToInsert = "Sélectionner les diapositives à insérer dans la présentation";
					Messages.LibraryV2.UI.TooltipLockedSlide = "Cette diapositive est vérrouillée. Vous ne pourrez modifier que le titre de la diapositive.";
					Messages.LibraryV2.UI.TooltipSourceSlide = "Cette diapositive sert de diapositive source. Si vous la remplacez, toutes les présentations contenant un lien vers cette diapositive seront modifiées.";
					Messages.LibraryV2.UI.TooltipLinkedSlide = "Ceci est une diapositive liée. Si vous voulez la modifier, il suffit de modifier la diapositive source.";
					Messages.LibraryV2.UI.NotificationConfirm = "Une notification de mise à jour a été envoyée.";
					Messages.LibraryV2.UI.TooltipShowNotifications = "Afficher les notifications";
					Messages.LibraryV2.UI.TooltipDeleteNotification = "Supprimer la notification";
					Messages.LibraryV2.UI.CtxMenuNotifications = "Notifications";
					Messages.LibraryV2.UI.NotificationItemUpdated = "un élément a été mis à jour";
					Messages.LibraryV2.UI.NotificationReplacementSuggestion = "un utilisateur a publié une suggestion";
					Messages.LibraryV2.UI.AcceptedReplacementSuggestion = "votre suggestion de remplacement a été acceptée";
					// The slot comes after the words here, which is why the duration is formatted
					// into a whole template instead of having "ago" appended.
					Messages.LibraryV2.UI.NotificationDateMessage = "il y a {0}";
					Messages.LibraryV2.UI.NotificationUserLabel = "utilisateur : ";
					Messages.LibraryV2.UI.NotificationItemLabel = "élément : ";
					Messages.LibraryV2.UI.NotificationAdminLabel = "administrateur : ";
					Messages.LibraryV2.UI.MarkAsReadButton = "Tout marquer comme lu";
					Messages.LibraryV2.UI.NoNotifications = "Aucune notification";
					// The insert tooltips sit later in this branch than in the English one. The
					// order of assignments has no effect apart from the SelectAll dependency.
					Messages.LibraryV2.UI.TooltipInsertElement = "L'insertion est également possible par glisser/déposer.\nSi vous avez sélectionné plusieurs éléments, utilisez la touche entrée pour les insérer d'un seul coup.";
					Messages.LibraryV2.UI.TooltipInsertWorkbook = "Un classeur inséré sera ouvert dans une nouvelle fenêtre.\nSi vous avez sélectionné plusieurs éléments, utilisez la touche entrée pour les insérer d'un seul coup.";
					Messages.LibraryV2.UI.TooltipInsertDocument = "Un document inséré sera ouvert dans une nouvelle fenêtre.\nSi vous avez sélectionné plusieurs éléments, utilisez la touche entrée pour les insérer d'un seul coup.";
					Messages.LibraryV2.UI.TooltipInsertShapeInMask = "Insérer directement dans le masque de façon à impacter toutes les diapositives.\nSi l'objet est déjà présent dans le masque, il sera supprimé.";
					Messages.LibraryV2.UI.TooltipInsertResizeShape = "Redimensionner l'élément pour l'adapter à l'objet ou à la diapositive sélectionné(e).";
					Messages.LibraryV2.UI.TooltipInsertAndResizeSlides = "Insère les diapositives en les adaptant à la taille de la présentation active.";
					Messages.LibraryV2.UI.TooltipInsertIntoNewPresentation = "Crée une nouvelle présentation et insère les diapositives";
					Messages.LibraryV2.UI.TooltipSearch = "Recherche du contenu dans les bibliothèques";
					Messages.LibraryV2.UI.TooltipPublishCurrentWorkbook = "Publier le classeur actif dans le dossier sélectionné.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSheetsAsDeck = "Publier les feuilles sélectionnées dans le dossier sélectionné.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSheetsIndividually = "Publier les feuilles sélectionnées dans le dossier sélectionné individuellement.";
					Messages.LibraryV2.UI.TooltipPublishCurrentDocument = "Publier le document actif dans le dossier sélectionné.";
					Messages.LibraryV2.UI.TooltipPublishSelectedText = "Publier le texte sélectionné dans le dossier sélectionné.";
					Messages.LibraryV2.UI.TooltipPublishSelectedShapesFromPresentation = "Publier les objets sélectionnés. Si vous sélectionnez plusieurs diapositives, tous les objets qui s'y trouvent seront publiés.\nLes objets non pertinents, comme les zones de texte vides, ne sont pas publiés.";
					Messages.LibraryV2.UI.TooltipPublishSelectedShapesFromDocument = "Publier les objets sélectionnés individuellement.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSlidesAsDeck = "Les diapositives sélectionnées seront ajoutées à la bibliothèque de manière groupée.\nElles pourront ensuite être insérées simultanément en un clic.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSlidesAsLinkedDeck = "Certaines des diapositives sélectionnées sont également présentes individuellement dans la bibliothèque.\nEn publiant en tant que présentation liée, celles-ci représenteront toujours la version des diapositives individuelles de la bibliothèque au lieu de leur version au moment de la publication du jeu de diapositives.";
					Messages.LibraryV2.UI.TooltipPublishSelectedSlidesIndividually = "Un élément par diapositive sera ajouté à la bibliothèque.";
					Messages.LibraryV2.UI.TooltipRegenerateSlides = "Régénérer toutes les diapositives en utilisant le masque de la présentation active";
					Messages.LibraryV2.UI.TooltipAdvancedPublish = "Publier une présentation liée et des diapositives verrouillées";
					Messages.LibraryV2.UI.TooltipDisplayInExplorer = "Utiliser l'explorateur de fichier pour renommer, déplacer ou supprimer les dossiers et fichiers de la bibliothèque.";
					Messages.LibraryV2.UI.TooltipShowInCache = "Utiliser l'explorateur de fichier pour inspecter le cache.";
					Messages.LibraryV2.UI.TooltipAddShape = "Publier les objets sélectionnés dans une présentation existante.\nUtilisez le volet de sélection pour en modifier le titre avant de publier.\n\nLes objets suivants ne sont pas publiés :\n- pieds de pages,\n- objets contenus dans une diapositive de table des matières,\n- zones de texte pour les titres,\n- objets masqués,\n- objets contenant un lien OLE,\n- et les espaces réservés vides.";
					Messages.LibraryV2.UI.TooltipAddSelectedSheetsAsDeck = "Publier les feuilles sélectionnées à côté de celles qui existent déjà.\nLorviLin stocke le titre de chaque feuille pour permettre une recherche textuelle.";
					Messages.LibraryV2.UI.TooltipAddSelectedSheetsIndividually = "Publier chaque feuille sélectionnée individuellement à coté de celles qui existent déjà.";
					Messages.LibraryV2.UI.TooltipCannotAddWorkbook = "L'ajout d'un classeur à un fichier existant n'est pas autorisé.";
					Messages.LibraryV2.UI.TooltipCannotAddDocument = "L'ajout d'un document à un fichier existant n'est pas autorisé.";
					Messages.LibraryV2.UI.TooltipAddText = "Publier le texte sélectionné dans un fichier existant.";
					Messages.LibraryV2.UI.TooltipEditShape = "Remplacer cet objet par l'objet sélectionné.";
					Messages.LibraryV2.UI.TooltipEditSlides = "Remplacer ces diapositives par les diapositives sélectionnées.";
					Messages.LibraryV2.UI.TooltipViewSuggestions = "Voir les suggestions de remplacement suggérées par les utilisateurs finaux.";
					Messages.LibraryV2.UI.TooltipSuggestSlides = "Suggérer aux administrateurs de la bibliothèque de remplacer cet élément par les diapositives sélectionnées.";
					Messages.LibraryV2.UI.TooltipEditWorkbook = "Remplacer ce classeur par le classeur actif.";
					Messages.LibraryV2.UI.TooltipEditSheetDeck = "Remplacer ces feuilles par les feuilles sélectionnées.";
					Messages.LibraryV2.UI.TooltipEditDocument = "Remplacer ce document par le document actif.";
					Messages.LibraryV2.UI.TooltipEditRange = "Remplacer ce texte par la sélection actuelle.";
					Messages.LibraryV2.UI.TooltipFilterByContentType = "Filtrer sur le type de contenu";
					// Same singular/plural pair as English, sharing the {0} count: 1 gives "1
					// élément trouvé".
					Messages.LibraryV2.UI.TextItemCountPanePlural = "{0} éléments trouvés";
					Messages.LibraryV2.UI.TextItemCountPaneSingular = "{0} élément trouvé";
					Messages.LibraryV2.UI.WarningBeforeDeleteTitle = "Confirmez la suppression";
					Messages.LibraryV2.UI.WarningBeforeDeleteMessage = "Veuillez confirmer la suppression de {0}.\nCette action est irréversible.";
					Messages.LibraryV2.UI.WarningBeforeMultipleDeleteMessage = "Veuillez confirmer la suppression de {0} éléments.\nCette action est irréversible.";
					Messages.LibraryV2.UI.WarningBeforeEditTitle = "Confirmez le remplacement";
					Messages.LibraryV2.UI.WarningBeforeEditMessage = "Veuillez confirmer le remplacement de {0}.\nCette action est irréversible.";
					Messages.LibraryV2.UI.AdminActionImpossibleWhileSyncing = "La bibliothèque est en cours de synchronisation.\nVeuillez réessayer dans quelques secondes.";
					Messages.LibraryV2.UI.AdminActionImpossibleWhileSyncingTitle = "Synchronisation en cours";
					Messages.LibraryV2.UI.AdminActionImpossibleWithoutIndexer = "La bibliothèque est verrouillée par une autre application. Veuillez fermer les applications Office et réessayer.";
					Messages.LibraryV2.UI.AdminActionImpossibleWithoutIndexerTitle = "Bibliothèque verrouillée";
					Messages.LibraryV2.UI.TooltipNumberOfShapes = "Nombre d'objets";
					Messages.LibraryV2.UI.TooltipNumberOfSlides = "Nombre de diapositives";
					Messages.LibraryV2.UI.TooltipNumberOfWorkbooks = "Nombre de classeurs";
					Messages.LibraryV2.UI.TooltipNumberOfSheets = "Nombre de feuilles";
					Messages.LibraryV2.UI.TooltipNumberOfDocuments = "Nombre de documents";
					Messages.LibraryV2.UI.TooltipNumberOfTexts = "Nombre de textes";
					Messages.LibraryV2.UI.TooltipDemoCheckBox = "Afficher/masquer cette bibliothèque";
					Messages.LibraryV2.UI.FolderCouldNotBeCreated = "Le dossier {0} n'a pas pu être créé.\nCela peut être dû à des droits d'administration insuffisants.";
					// Keeps the "{0} {1}" pair of the English template. With 5 and ItemPlural, it
					// reads "supprimer 5 éléments".
					Messages.LibraryV2.UI.ConfirmNodeDeletion = "Cette action va supprimer {0} {1} et est irréversible.\n\nConfirmez-vous la suppression ?";
					Messages.LibraryV2.UI.ItemSingular = "élément";
					Messages.LibraryV2.UI.ItemPlural = "éléments";
					Messages.LibraryV2.UI.ConfirmNodeDeletionTitle = "Confirmez la suppression";
					Messages.LibraryV2.UI.FolderNotDeleted = "Le dossier n'a pas été entièrement supprimé";
					Messages.LibraryV2.UI.FolderContainsUnrecognizedFiles = "Ce dossier contient des fichiers non reconnus par la bibliothèque {0}.";
					Messages.LibraryV2.UI.OpenInFileExplorer = "Ouvrir dans l'explorateur";
					Messages.LibraryV2.UI.CtxMenuNodeDelete = "Supprimer";
					Messages.LibraryV2.UI.TooltipFolderDelete = "Supprimer tous les fichiers et sous-dossiers contenus dans ce dossier";
					Messages.LibraryV2.UI.TooltipLeafDelete = "Supprimer ce fichier";
					Messages.LibraryV2.UI.CtxMenuInsertInCurrentWorkbook = "Insérer dans le classeur actuel";
					Messages.LibraryV2.UI.TooltipInsertInCurrentWorkbook = "Si vous avez sélectionné plusieurs éléments, utilisez la touche entrée pour les insérer d'un seul coup.";
					Messages.LibraryV2.UI.TooltipEmptyFolder = "Ce dossier est vide et ne sera pas visible par les utilisateurs";
					// {0} is the signed-in account. French spacing puts a space before the closing
					// colon.
					Messages.LibraryV2.UI.LoggedInSharePointAs = "Connecté à SharePoint en tant que {0} :";
					Messages.LibraryV2.UI.LogOut = "Déconnexion";
					Messages.LibraryV2.UI.ConfirmFolderDragAndDrop = "Déplacer le dossier dans \"{0}\" ?";
					Messages.LibraryV2.UI.ConfirmFileDragAndDrop = "Déplacer le fichier dans \"{0}\"?";
					Messages.LibraryV2.UI.ConfirmDragAndDropTitle = "Confirmer le déplacement";
					Messages.LibraryV2.UI.GoBackToLibrary = "Retourner à la bibliothèque";
					Messages.LibraryV2.UI.ReplacementSuggestion = "Suggestion de remplacement";
					Messages.LibraryV2.UI.Original = "Original";
					Messages.LibraryV2.UI.SuggestionsSingular = "Suggestion";
					Messages.LibraryV2.UI.SuggestionsPlural = "Suggestions";
					Messages.LibraryV2.UI.User = "Utilisateur : ";
					Messages.LibraryV2.UI.Date = "Date : ";
					Messages.LibraryV2.UI.Approve = "Approuver";
					Messages.LibraryV2.UI.Reject = "Rejeter";
					Messages.LibraryV2.UI.InsertIntoCurrentPresentation = "Insérer dans la présentation active";
					Messages.LibraryV2.UI.SuggestAReplacement = "Suggérer un changement";
					Messages.LibraryV2.UI.AboutToSuggestReplacingItem = "Vous êtes sur le point de suggérer le remplacement de \"{0}\" par les diapositives sélectionnées.\n\nVeuillez donner du contexte :";
					Messages.LibraryV2.UI.PleaseExplainYourRequest = "Veuillez expliquer votre suggestion";
					Messages.LibraryV2.UI.Send = "Envoyer";
					Messages.LibraryV2.UI.SuggestionAlreadyProcessed = "La suggestion a déjà été traitée";
					Messages.LibraryV2.UI.SuggestionHasBeenSubmitted = "Votre suggestion a été envoyée aux administrateurs de la bibliothèque";
					Messages.LibraryV2.UI.RequestHasBeenSent = "Votre demande a été envoyée à votre équipe IT, qui reviendra vers vous dès que possible.";
					Messages.LibraryV2.UI.LibraryMismatchErrorMessage = "Une ou plusieurs bibliothèques ne figurent pas parmi les bibliothèques renseignées par votre administrateur. Merci de vérifier le chemin de vos bibliothèques dans vos paramètres.";
					Messages.LibraryV2.UI.EmailNotSentErrorMessage = "Nous n'avons pas réussi à envoyer un email à votre admin, veuillez réessayer. Si le problème persiste, veuillez contacter le support.";
					Messages.LibraryV2.UI.SourceSlidesOf = "Diapositives sources de {0}";
					Messages.LibraryV2.UI.DependentSlidesOf = "Diapositives dépendant de {0}";
					Messages.LibraryV2.UI.AddedToMyFavorites = "Ajouté aux favoris";
					Messages.LibraryV2.UI.GoToFavoriteTab = "Accéder aux favoris";
					Messages.LibraryV2.ManageTagsWindow.Title = "Gérer les étiquettes";
					Messages.LibraryV2.ManageTagsWindow.Cancel = "Annuler";
					// The three parts join as "Ajouter une nouvelle étiquette (" + "Entrée" + "
					// pour confirmer)". The middle part holds the key name alone, as in English.
					Messages.LibraryV2.ManageTagsWindow.PlaceholderBeginning = "Ajouter une nouvelle étiquette (";
					Messages.LibraryV2.ManageTagsWindow.PlaceholderMiddle = "Entrée";
					Messages.LibraryV2.ManageTagsWindow.PlaceholderEnd = " pour confirmer)";
					Messages.LibraryV2.ManageTagsWindow.TagsWillBeAssignedToXxItems = "Les étiquettes vont être attribuées à {0} éléments.";
					Messages.LibraryV2.LinkedSlideSourceOperation.ConfirmationTitle = "Attention";
					// Built from constant pieces joined at compile time. The lone "\n" pieces and
					// the final "\n\n" insert the blank lines between the warning, the "Pourquoi
					// ?" block, the suggestion and the question.
					Messages.LibraryV2.LinkedSlideSourceOperation.ReplaceSourceSlideWithDeckConfirmation = "Vous êtes sur le point de remplacer une diapositive qui sert de source à des présentations liées dans votre bibliothèque.\n"
						+ "\n"
						+ "Si vous remplacez cette diapositive par plusieurs (opération en cours), les liens seront cassés.\n"
						+ "\n"
						+ "Pourquoi ?\n"
						+ "LorviLin ne permet pas d'utiliser un ensemble de diapositives en tant que source.\n"
						+ "Vous ne pouvez lier que des diapositives individuelles.\n"
						+ "\n"
						+ "Suggestion :\nVous pouvez publier votre sélection de diapositives actuelle en tant que diapositives individuelles.\nPuis insérer ces diapositives dans les autres présentations, que vous pourrez publier en tant que présentations liées."
						+ "\n\n"
						+ "Confirmez-vous le remplacement ?";
					// The French captions are the bare verbs, where the English ones say "Replace
					// anyway" and "Delete anyway".
					Messages.LibraryV2.LinkedSlideSourceOperation.ReplaceAnyway = "Remplacer";
					Messages.LibraryV2.LinkedSlideSourceOperation.DeleteSourceSlideConfirmation = "Vous êtes sur le point de supprimer une diapositive qui sert de source à des présentations liées dans votre bibliothèque.\nSi vous supprimez cette source, les liens dans les présentations qui y font référence ne fonctionneront plus.\n\nConfirmez-vous la suppression ?";
					Messages.LibraryV2.LinkedSlideSourceOperation.DeleteXxItemsIncludingSourceSlideConfirmation = "Vous vous apprêtez à supprimer {0} éléments, dont des diapositives qui servent de source à des présentations liées.\nSi vous supprimez ces sources, les liens dans les présentations qui y font référence ne fonctionneront plus.\n\nConfirmez-vous la suppression ?";
					Messages.LibraryV2.LinkedSlideSourceOperation.DeleteAnyway = "Supprimer";
					Messages.LibraryV2.SavedSearches.NoSavedSearchesYetTitle = "Pas de recherches enregistrées";
					Messages.LibraryV2.SavedSearches.NoSavedSearchesYetDescription = "Utilisez le bouton \"Enregistrer la recherche\" pour mettre en favoris vos filtres préférés.";
					Messages.LibraryV2.SavedSearches.SaveSearch = "Enregistrer la recherche";
					Messages.LibraryV2.SavedSearches.SaveSearchInputBoxTitle = "Sauvegarder votre recherche";
					Messages.LibraryV2.SavedSearches.SaveSearchInputBoxDescription = "Nommer votre recherche";
					Messages.LibraryV2.SavedSearches.SearchSuccessfullySaved = "Recherche enregistrée avec succès";
					Messages.LibraryV2.SavedSearches.SearchSuccessfullySavedDescription = "Vous pouvez la retrouver dans l'onglet Recherches";
					Messages.LibraryV2.SavedSearches.YourSavedSearches = "Vos recherches enregistrées";
					Messages.LibraryV2.SavedSearches.Rename = "Renommer";
					Messages.LibraryV2.SavedSearches.RenameSearch = "Renommer la recherche";
					Messages.LibraryV2.SavedSearches.EnterNewName = "Veuillez renseigner un nouveau nom pour la recherche.";
					Messages.LibraryV2.SavedSearches.SearchNameAlreadyExists = "Une recherche ayant le même nom existe déjà.";
					Messages.LibraryV2.SavedSearches.Delete = "Supprimer";
					Messages.LibraryV2.SavedSearches.ConfirmSearchDeletionWindowTitle = "Supprimer la recherche";
					// {0} is the saved search's name, in literal quotes. The \n puts the question
					// on its own line.
					Messages.LibraryV2.SavedSearches.ConfirmSearchDeletionDetails = "Une fois supprimée, la recherche \"{0}\" ne pourra plus être rétablie.\nSouhaitez-vous la supprimer quand même ?";
					Messages.LibraryV2.SavedSearches.ContentNoLongerAvailable = "Ce contenu n'est plus disponible. Veuillez vérifier auprès de votre administrateur.";
					Messages.LibraryV2.SavedSearches.ActionButtonLabel = "Sauvegarder";
					// French favorites texts, keeping the "(🛠)" suffix in the pane title as the
					// English branch does.
					Messages.LibraryV2.FavoritesPane.TitlePane = "Mes Favoris (🛠)";
					Messages.LibraryV2.FavoritesPane.NoFavoritesYet = "Pas encore de favoris";
					Messages.LibraryV2.FavoritesPane.NoFavoritesYetDescription = "Ajoutez des favoris en cliquant sur l'icône d'étoile.";
					Messages.LibraryV2.FavoritesPane.GoToMyLibrary = "Accéder à ma bibliothèque";
					// Ends the French branch; as with the English case, C# requires it.
					break;
				// Any other code, including differently cased codes, regional variants, an empty
				// string and null, lands here. It assigns nothing and falls back to no language,
				// so every member keeps the value it already had.
				default:
					break;
			}
		}
	}
}
