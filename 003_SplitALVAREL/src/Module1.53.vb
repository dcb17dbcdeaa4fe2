' Declares the value structures the module shares: parameter bundles for intake and meal analysis,
' column extraction and conditional channel transforms, selection and zoom state, a spreadsheet
' write cursor, setup paths, stats flags and a per-file header record. These structures carry
' fields only, with no methods or initial values, so every field starts at its type's default
' (zero, False or Nothing) until assigned. Being Structures, they copy by value on assignment, but
' their array fields are references, so a copy and its original share the same arrays.
Imports LibDataAnalysis.AnalysisHelper
Imports LibExpeData.CoreUtils
Imports LibExpeData.FileUtils
Imports LibExpeDataUI.GraphingTools
Imports LibExpeDataUI.Utils
Imports Microsoft.Office.Interop
Imports System.Reflection
Imports SplitALVAREL.My

Partial Module Module1 

    Public Structure zQuickStats
        Dim Mean As Single
        Dim SD As Single
        Dim n As Integer
    End Structure

    ''' <summary>
    ''' Groups every intake-detection and meal-analysis setting into one value; all its fields are
    ''' scalars or strings, so a copy passed ByVal is fully independent and cannot alter the
    ''' caller's settings.
    ''' </summary>
    Public Structure zIntakeParams
        Dim ChanName As String
        Dim ChanNum As Integer
        Dim DestChanName As String
        Dim DestChanNum As Integer
        Dim Selected As Boolean
        Dim Slide As Integer
        Dim MinSD As Single
        Dim MaxProb As Single

        Dim MinEventSec As Single
        Dim MaxPauseSec As Single
        Dim MinIntake As Single
        Dim MaxIntake As Single

        Dim AnalyzeMeals As Boolean
        Dim MinMealMass As Single
        Dim MaxMealMass As Single
        Dim MaxMealPause As Single
        Dim ToClip As Boolean
        Dim NoNeg As Boolean
        Dim RFIDChan As Integer

        Dim SaveSummary As Boolean
        Dim SummaryFileName As String
        Dim SummaryAppend As Boolean

        Dim ErrorString As String

        Dim OnlyPatternAnalysis As Boolean
    End Structure


    ''' <summary>
    ''' Describes one extraction column; CritFrom is a String while CritTo is a Single, so the two
    ''' bounds of a criterion are stored in different forms.
    ''' </summary>
    Public Structure zExtract_Columns
        Dim SourceName As String
        Dim Selected As Boolean
        Dim ClearFirst As Boolean
        Dim UserVars As Boolean
        Dim CritName As String
        Dim SelString As String
        Dim CritFrom As String
        Dim CritTo As Single
        Dim DecimalPlaces As Integer
        Dim SelPerc As Single
        Dim ProcType As String
        Dim Column_Title As String
        Dim Destination As String
        Dim ErrorMessage As String
    End Structure

    ''' <summary>
    ''' Holds the selection twice, in samples (FromSample, ToSample) and in pixels (StartTwips,
    ''' EndTwips), alongside the visible window bounds and the zoom click state.
    ''' </summary>
    Public Structure zSel
        Dim FromSample As Integer 'In samples
        Dim ToSample As Integer 'In samples
        Dim Selected As Boolean 'Selection State
        Dim StartTwips As Integer 'Start of Selection in Pixels    
        Dim EndTwips As Integer 'End of Selection in Pixels
        Dim Selecting As Boolean 'UNUSED   
        Dim Samples As Integer 'UNUSED
        Dim WindowStart As Integer 'Start of visible window (in Pixels)
        Dim WindowEnd As Integer 'End of visible window (in pixels)
        Dim WindowZooming As Boolean   'Selection region zoom window status
        Dim WindowZoom As Boolean  'Visible window zoom status
        Dim ZoomClickX As Single 'Pixel click location of 1st zoom click
        Dim ZoomClickY As Single 'Pixel click location of 1st zoom click
        Dim ViewMarkers As Boolean 'Are markers visible (True)?
        Dim StartStore As Integer 'Start of Selection in Pixels  (Used during selection expansion)  
        Dim EndStore As Integer 'End of Selection in Pixels   (Used during selection expansion)
    End Structure

    Public Structure zScratch
        Dim IntVar1 As Integer 'Intake start sample index
        Dim ErrorMessage As String
        Dim JustAString As String
        Dim Cancel As Boolean
    End Structure

    ''' <summary>
    ''' Row and Col form the write cursor; the four arrays start as Nothing, so each needs a ReDim
    ''' before its first element is written, and copying a zSpread shares them.
    ''' </summary>
    Public Structure zSpread
        Dim Row As Integer 'Current location (row) during writes
        Dim Col As Integer 'Current location (col) during writes
        Dim IsModified As Boolean
        Dim IsSaved As Boolean
        Dim VarNum As Integer
        Dim VarStart As Integer
        Dim MeLocal() As Single
        Dim ColNames() As String
        Dim Sel() As Boolean
        Dim Var() As Single
    End Structure

    ''' <summary>
    ''' Holds intake and meal results (means, SDs, counts, totals) together with threshold fields
    ''' such as MinIntake and MaxMealPause that also appear in zIntakeParams.
    ''' </summary>
    Public Structure zIntake
        Dim InMean As Single
        Dim InSD As Single
        Dim InTotal As Single
        Dim InDurMin As Single
        Dim InDurSD As Single
        Dim InDurN As Integer
        Dim InForce As Single
        Dim InForceSD As Single
        Dim InterInMin As Single
        Dim InterInSD As Single
        Dim InterInN As Integer
        Dim InN As Integer
        Dim MealMean As Single
        Dim MealSD As Single
        Dim MealN As Integer
        Dim MealTotal As Single
        Dim MealDurMin As Single
        Dim MealDurSD As Single
        Dim SDSlideN As Integer
        Dim SDCrit As Single
        Dim InProbability As Single
        Dim IgnoreNegative As Boolean
        Dim MinIntake As Single
        Dim MaxIntake As Single
        Dim MinInSec As Single
        Dim MaxPauseSec As Single
        Dim MinMealMass As Single
        Dim MaxMealPause As Single
    End Structure
    ''' <summary>
    ''' Header record for one data file; the date and time parts are Single rather than Integer, and
    ''' its field set matches what the acquisition adapter reads from ALVAREL (date parts, SInt,
    ''' Samples, Units, Units2, Markers).
    ''' </summary>
    Public Structure zExpeDataStruct
        Dim Name As String
        Dim FileName As String
        Dim PathName As String
        Dim Version As Single
        Dim Channels As Integer
        Dim MaxChannels As Integer
        Dim Samples As Integer
        Dim NewChannels As Integer
        Dim SInt As Single
        Dim Year As Single
        Dim Month As Single
        Dim Day As Single
        Dim Hour As Single
        Dim Minute As Single
        Dim Second As Single
        Dim Remarks As String
        Dim ERemarks As String
        Dim Markers As Integer
        Dim StoredMarkers As Integer
        ''' <summary>
        ''' Units, Units2, Instrument, GraphColor, ChannelVars, UserVars, HazCage and NoteMarker
        ''' start as Nothing and are shared, not copied, when the structure is assigned.
        ''' </summary>
        Dim Units() As String
        Dim Units2() As String
        Dim Instrument() As String
        Dim GraphColor() As Integer
        Dim ChannelVars(,) As Single
        Dim UserVars() As Single
        Dim UserVarNames As String
        Dim NoteMarkers As Integer
        Dim NoteMarker() As String
        Dim SetupFile As String
        Dim SetupPath As String
        Dim StartOfFile As Date
        Dim EndOfFile As Date
        'Promethion Files Only:
        Dim OriginalFileName As String
        Dim StartDate As Date
        Dim EndDate As Date
        Dim IsPromethion As Boolean
        Dim IsMultiplexed As Boolean
        Dim MaxMux As Integer
        Dim MaxCage As Integer
        Dim HazMetabolic As Boolean
        Dim HazRawMetabolic As Boolean
        Dim HazCage() As Boolean 'Cage selection status
        ' End Promethion Files
        Dim Active As Integer
        Dim Target As Integer
        Dim CanUndo As Boolean
        Dim Selected As Boolean 'Display in Macro?
        Dim SelFrom As Integer
        Dim SelTo As Integer
        Dim [zOperator] As String
        Dim Delimiter As String
        Dim ErrorString As String
        Dim ZStored As Single
        ' BEGIN FileSeries info
        Dim LagSamples As Integer
        ' End FileSeries info
    End Structure

    ''' <summary>
    ''' Describes one conditional transform: up to three condition and test pairs, a Slope and
    ''' Intercept pair, and a second Else pair that goes with the ElseClause flag.
    ''' </summary>
    Public Structure zBoolean
        Dim ChanName As String
        Dim TargName As String
        Dim Type As String
        Dim Conditional As String
        Dim TestFloat As Single
        Dim TestInt As Integer
        Dim Conditional2 As String
        Dim Test2 As Integer
        Dim Conditional3 As String
        Dim Test3 As Integer

        Dim Selected As Boolean
        Dim Slope As Single
        Dim Intercept As Single
        Dim ElseClause As Boolean
        Dim ElseSlope As Single
        Dim ElseIntercept As Single
        Dim ErrorMessage As String
    End Structure

    Public Structure Setupp
        Dim LastFileName As String
        Dim LastFilePath As String
        Dim LastMacroName As String
        Dim LastMacroPath As String
        Dim DaemonLocation As String
        Dim AppDir As String
        Dim VizScriptName As String
        Dim VizGroups As String
        Dim SetupString As String
        Dim SetupFile As String
    End Structure
    ''' <summary>
    ''' Only zStats carries the Serializable attribute here, so it alone can pass through
    ''' serializers that require that attribute.
    ''' </summary>
    <Serializable>
    Public Structure zStats
        Dim IsChecked As Boolean
        Dim Description As String
        Dim Scratch As Boolean
    End Structure


End Module
