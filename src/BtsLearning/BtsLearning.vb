Imports System.Collections.Generic
Imports System.Reflection
Imports System.Xml.Serialization

Namespace BtsLearning


#Region "Enums"

''' <summary>
''' Outcome of a call; until set, Succeeded is False, ErrorCode is 0 and ErrorMessage is Nothing.
''' </summary>
Public Class BtsResponseCls

        Public Succeeded As Boolean
        Public ErrorCode As Integer
        Public ErrorMessage As String

End Class

#End Region ' Bllanks Enums


#Region "Business Input Classes"


    ''' <summary>
    ''' A single value describing a series; TsDataType tells whether Value is meant as a double or
    ''' an integer, though it is always stored as Double.
    ''' </summary>
    Public Class AttributeCls

        Public Discrete As Boolean

        ''' <summary>
        ''' Tipo di dato: Doubke, integer
        ''' </summary>
        ''' <remarks></remarks>
        Public TsDataType As TsDataTypeEnum

        'The covariate value in a market can conditionate sales in a different market
        '<-- this should be specified somewhere --!
        '  (e.G. some marketing events or travel promotions)
        'A market can be the main driver of sales and in the same way
        '   the driver of sales of another market.
        'The series to which it belongs and the influence will be
        '   specified at a later time by other business.

        Public Value As Double

    End Class


    ''' <summary>
    ''' A covariate series over the loaded periods, together with its lag limit and flags.
    ''' </summary>
    Public Class CovariateCls

        Public Categorical As Boolean
        Public Discrete As Boolean
        Public Controlled As Boolean
        ''' <summary>
        ''' Tipo di dato: Doubke, integer
        ''' </summary>
        ''' <remarks></remarks>
        Public TsDataType As TsDataTypeEnum

        ''' <summary>
        ''' Covariate value over time
        ''' </summary>
        ''' <remarks></remarks>
        Public tsCovariate() As Double


        'The covariate value in a market can conditionate sales in a different market 
        '<-- this should be specified somewhere --!
        '  (e.G. some marketing events or travel promotions)
        'A market can be the main driver of sales and in the same way 
        '   the driver of sales of another market.
        'The series to which it belongs and the influence will be 
        '   specified at a later time by other business.

        Public Forced As Boolean

        ''' <summary>
        ''' The constructor applies this, so every new covariate starts with MaxLag 2 until a caller
        ''' changes it.
        ''' </summary>
        Private Const MAX_LAG_DEFAULT As Integer = 2
        Public MaxLag As Integer

        Public Sub New(ByVal _LastLoadedPeriod As Integer)

            MaxLag = MAX_LAG_DEFAULT

            ' One zero-filled slot per loaded period: LastLoadedPeriod 36 gives indices 0 to 35,
            ' and 0 gives an empty array.
            ReDim tsCovariate(_LastLoadedPeriod - 1)

        End Sub

    End Class


    ''' <summary>
    ''' EventPeriodIDs is not created here and stays Nothing until a caller assigns a list.
    ''' </summary>
    Public Class OutlierType

        Public EventPeriodIDs As List(Of Integer)
        Public Nature As BtsLearning.OutlierNatureEnum

    End Class


#End Region ' Business Input Classes


#Region "Main Classes"


    ''' <summary>
    ''' One time series of a node, with links to its parent and child series, observed and forecast
    ''' values, intervals and error measures.
    ''' </summary>
    Public Class TsCls

        Public NodeID As Integer
        Public ParentNodeID As Integer
        Public Node As NodeCls
        Public ParentNode As NodeCls

        Public TSID As Integer
        Public ParentTSID As Integer
        Public ParentTS As TsCls

        ''' <summary>
        ''' Each Integer key holds a list of child series; the constructor creates it empty.
        ''' </summary>
        Public ChildTS As Dictionary(Of Integer, List(Of TsCls))

        ''' <summary>
        ''' (0) entity or hierarchical location member ID.
        ''' Since category and channel can not be at the same time 
        ''' hierarchical levels, we can manage both as hierarchical levels.
        ''' 
        ''' EntitiesMember(0) = "Category"
        ''' EntitiesMember(1) = "Channel"
        ''' 
        ''' GeoLiv and TimeLiv are identified in a hierarchical location
        ''' tree in which they are levels containing a variable 
        ''' number of members.
        ''' Each time series variable in a hierarchical location tree
        ''' has the value (or UPB = -1, see above) of a member in every level:
        ''' EntitiesMember(GeoLiv) = GeoMember
        ''' EntitiesMember(TimeLiv) = TimeMember
        ''' EntitiesMember(2..n) = "Category and Channel or Category, Channel, ... n"
        ''' </summary>
        ''' <remarks></remarks>
        Public EntitiesMember() As Integer

    ''' <summary>
    ''' KeyValuePair(Of EntityName, EntityID)
    ''' Example: KeyValuePair(Of Category, NoCategory)
    ''' Where KeyValuePair(Of EntityName, EntityID) is an Attribute without a value
    ''' </summary>
    ''' <remarks></remarks>
    Public Attributes As List(Of AttributeCls)

        ''' <summary>
        ''' Ordering is relevant
        ''' </summary>
        ''' <remarks></remarks>
        Public CovariatesID As Dictionary(Of Short, Integer)

        ''' <summary>
        ''' Smooth/Intermittent/Discontinued
        ''' </summary>
        ''' <remarks></remarks>
        Public TStype As TsTypeEnum

        ''' <summary>
        ''' Actual value over time
        ''' </summary>
        ''' <remarks></remarks>
        Public ObservedValues() As Double

        ''' <summary>
        ''' Forecasted values (user selected) when needed
        ''' </summary>
        ''' <remarks></remarks>
        Public ForecastValues() As Double

        ''' <summary>
        ''' Lower forecast interval value over time
        ''' </summary>
        ''' <remarks></remarks>
        Public IntervalLowerValues() As Double

        ''' <summary>
        '''Upper forecast interval value over time
        ''' </summary>
        ''' <remarks></remarks>
        Public IntervalUpperValues() As Double

        ''' <summary>
        ''' MAE (Mean Absolute Error) over time
        ''' </summary>
        ''' <remarks></remarks>
        Public MAE() As Double

        ''' <summary>
        ''' MASE (Mean Absolute Scaled Error) over time
        ''' </summary>
        ''' <remarks></remarks>
        Public MASE() As Double

        ''' <summary>
        ''' MAPE (Mean Absolute Percentage Error) over time
        ''' </summary>
        ''' <remarks></remarks>
        Public MAPE() As Double

        ''' <summary>
        ''' MSE (Mean Square Error) over time
        ''' </summary>
        ''' <remarks></remarks>
        Public MSE() As Double

        Public MASEoverall As Double

        ''' <summary>
        ''' Internal variable, not written in Beams.xml
        ''' </summary>
        ''' <remarks></remarks>
        Public Warnings As Byte

        ''' <summary>
        ''' Outliers and level shift
        ''' </summary>
        ''' <remarks></remarks>
        Public Outliers As List(Of OutlierType)

        ''' <summary>
        ''' MId_and_Forecast, ARIMA parameters, UCS E.T.C.
        ''' calculated by open source
        ''' </summary>
        ''' <remarks></remarks>
        Public ModelParams As Byte()
        Public ModelInfo As Byte

        ''' <summary>
        ''' Total of absolute values of observed values (from first to last period)
        ''' </summary>
        ''' <remarks></remarks>
        Public TotalAbsObserved As Double

        ''' <summary>
        ''' Total of absolute values of forecast values
        ''' </summary>
        ''' <remarks></remarks>
        Public TotalAbsForecast As Double

        ''' <summary>
        ''' Only ObservedValues, EntitiesMember, Attributes and ChildTS are allocated here; the
        ''' forecast, interval and error arrays, Outliers and CovariatesID stay Nothing until
        ''' assigned.
        ''' </summary>
        Public Sub New(ByVal _TSID As Integer, ByVal _Node As NodeCls, ByVal _NodeID As Integer,
                       ByVal _ParentNode As NodeCls, ByVal _ParentNodeID As Integer,
                       ByVal LastLoadedPeriod As Integer, ByVal PeriodsNrForecast As Integer,
                       ByVal EntitiesMembersUB As Integer)

            TSID = _TSID

            Node = _Node
            NodeID = _NodeID
            ParentNode = _ParentNode
            ParentNodeID = _ParentNodeID

            ' Sized like CovariateCls.tsCovariate for the same LastLoadedPeriod, so one period
            ' index addresses both arrays.
            ReDim ObservedValues(LastLoadedPeriod - 1)
            ' The argument is an upper bound, not a count: EntitiesMembersUB 3 gives four members,
            ' indices 0 to 3.
            ReDim EntitiesMember(EntitiesMembersUB)

            Attributes = New List(Of AttributeCls)
            ChildTS = New Dictionary(Of Integer, List(Of TsCls))

        End Sub

    End Class 'TsCls

#End Region 'Main Classes


#Region "Main Class"

    ''' <summary>
    ''' Run settings and the node tree for one learning run.
    ''' </summary>
    Public Class BtsLearningCls

        ''' <summary>
        ''' Identify the best method to be adopted for each level in the node
        ''' </summary>
        ''' <remarks></remarks>
        Public GlobalMethod As BtsGlobalMethodEnum

        ''' <summary>
        ''' PeriodsNrObserved + PeriodsNrForecast 
        ''' in standard mode or
        ''' PeriodsNrObserved (PeriodsNrForecast = 0)
        ''' in update mode
        ''' </summary>
        ''' <remarks></remarks>
        Public PeriodsNrObserved As Integer
        Public PeriodsNrForecast As Integer
        Public FirstLoadedPeriod As Integer
        Public LastLoadedPeriod As Integer

        ''' <summary>
        ''' In update mode, the forecast calculation is switched off, this variable is false
        ''' In standard mode, the forecast calculation is switched on, this variable is true
        ''' </summary>
        ''' <remarks></remarks>
        Public ForecastUpdate As Boolean

        ''' <summary>
        ''' The constructor does not assign ConfidencePct, so it stays 0 until a caller sets it, for
        ''' example to this default.
        ''' </summary>
        Public Const CONFIDENCE_PCT_DEF As Short = 90
        Public ConfidencePct As Short
        Public ForecastNegativeValuesMode As Byte

        ''' <summary>
        ''' È la versione del Global Align using Cube che dovrebbe inserire dati actual
        ''' che possono provocare critic year
        ''' </summary>
        ''' <remarks></remarks>
        Public HereGlobalAlingUsingCubeVersion As Short = 0

        ''' <summary>
        ''' Created empty by the constructor; nodes are added by callers.
        ''' </summary>
        Public Nodes As List(Of NodeCls)

        ''' <summary>
        ''' NodeId of reconciliation (reconciliation node id)
        ''' </summary>
        ''' <remarks></remarks>
        Public ReconciliationNodeID As Integer

        ''' <summary>
        ''' We enable the ID of the two Covariate-Marketing-Promo  Description in the schema
        ''' In case is not possible to add entities member to the schema
        ''' 
        '''  We can enable, to the covariates, to hold a member value without graph info:
        '''  Enable covariate Blacklist / Whitelist solving the problem:
        '''  Categorical Covariate : if the value of the covariate is not 0, take into account,
        '''  Categorical covariate will be considered influencing or influenced for all
        '''  nodes of the tree. (des Is a good candidate)
        '''  This will make the categorical covariate very expensive in terms of resources, 
        '''  but this is not a problem for metadata (only one contains the database)
        ''' 
        '''  Another solution can be to hold the  map to the graph in the xml and in the database,
        '''  in same way we can map the blacklist and whitelist of columns.
        ''' </summary>
        ''' <remarks></remarks>
        Public CovariatesDictionary As Dictionary(Of Integer, CovariateCls)

        ' dbg funzioni test
        Public IDcounterTS As Integer
        'fine dbg

        Public OBSiDDv As Short
        Public OBStime As Short
        Public OBSblk As Short
        Public TsSampling As TsSamplingEnum

        ''' <summary>
        ''' Alias dello schema
        ''' </summary>
        ''' <remarks></remarks>
        Public ModelSerializationPathFileName As String = String.Empty

        ''' <summary>
        ''' Internal variable, not written in Schema.xml
        ''' </summary>
        ''' <remarks></remarks>
        Public Warnings As Byte

        ''' <summary>
        ''' Starts empty, so nothing is enabled until callers add entries; a List also accepts the
        ''' same output twice.
        ''' </summary>
        Public EnabledOutputs As List(Of BeamWriteToEnum)

        Public DbNam As String
        Public ScenarioName As String
        Public Result As String
        Public ResultFileName As String

        ''' <summary>
        ''' Merging is on by default, while HW_alpha, HW_beta and HW_gamma start at 0.
        ''' </summary>
        Public MergeObservedValues As Boolean = True
        Public HW_alpha As Single
        Public HW_beta As Single
        Public HW_gamma As Single

        ''' <summary>
        ''' Number of core to engage
        ''' </summary>
        ''' <remarks></remarks>
        Public MultiCore As Boolean
        Public MultiCoreNr As Integer

        ''' <summary>
        ''' Only the passed values and the Nodes, CovariatesDictionary and EnabledOutputs
        ''' collections are set here; ConfidencePct, ReconciliationNodeID, MultiCore, MultiCoreNr
        ''' and the HW_ fields keep their type defaults.
        ''' </summary>
        Public Sub New(ByVal _FirstLoadedPeriod As Integer, ByVal _LastLoadedPeriod As Integer,
                       ByVal _PeriodsNrObserved As Integer, ByVal _PeriodsNrForecast As Integer,
                       ByVal _ForecastUpdate As Boolean,
                       ByVal _OBSblk As Short, ByVal _OBSiDDv As Short, ByVal _OBStime As Short,
                       ByVal _TsSampling As TsSamplingEnum, ByVal _GlobalMethod As BtsGlobalMethodEnum,
                       ByVal _ModelSerializationPathFileName As String, ByVal _ForecastNegativeValuesMode As Byte)

            FirstLoadedPeriod = _FirstLoadedPeriod
            LastLoadedPeriod = _LastLoadedPeriod

            PeriodsNrObserved = _PeriodsNrObserved
            PeriodsNrForecast = _PeriodsNrForecast
            ForecastUpdate = _ForecastUpdate

            OBSblk = _OBSblk
            OBSiDDv = _OBSiDDv
            OBStime = _OBStime
            TsSampling = _TsSampling

            GlobalMethod = _GlobalMethod

            Nodes = New List(Of NodeCls)
            ' Dictionary.Add throws on a duplicate key, while assigning through the indexer
            ' replaces the earlier entry.
            CovariatesDictionary = New Dictionary(Of Integer, CovariateCls)

            ' dbg funzioni test
            IDcounterTS = -1
            ' fine dbg

            ModelSerializationPathFileName = _ModelSerializationPathFileName
            ForecastNegativeValuesMode = _ForecastNegativeValuesMode

            EnabledOutputs = New List(Of BeamWriteToEnum)

        End Sub

    End Class 'BtsLearningCls

#End Region ' Main Class

#Region "Config"


    ''' <summary>
    ''' Node configuration
    ''' </summary>
    ''' <remarks></remarks>
Public Class NodeCls

        ''' <summary>
        ''' Chain or location: "Italy" or "North America"
        ''' </summary>
        ''' <remarks></remarks>
        Public NodeName As String

        ''' <summary>
        ''' Chain, area ID
        ''' </summary>
        ''' <remarks></remarks>
        Public NodeID As Integer

        Public ParentNodeID As Integer
        Public iDDvTarget As Short 'Sales or Quantity

        Public ParentNode As NodeCls 'End of internal use
        Public ConfidencePct As Short 'Confidence level useful for final user
        Public Entities As List(Of Integer)
        Public TsDataType As TsDataTypeEnum
        Public TsList As List(Of TsCls) 'never serialized

        ''' <summary>
        ''' Total absolute values Observed of Target covariate, 
        ''' Quantity or Sales, Over Time,
        ''' originally calculated for Time series selection:
        ''' the reason to calculate this values is that I want to cut 
        ''' Time series having low missing impact.
        ''' It means that a time series will be included in the learning
        ''' if its values impact is greater than a threshold.
        ''' The threshold is the global Cut Pct.
        ''' 
        ''' This variable is equal to Sum(|y1|, |y2|, |yn|), where 
        ''' y1 ... yn is the target covariate, Quantity or Sales, 
        ''' Observed values over time.
        ''' </summary>
        ''' <remarks></remarks>
        Public CovariateUsage As Dictionary(Of Short, Double)

        ''' <summary>
        ''' Smoothness level in % used as input for selecting the right method
        ''' </summary>
        ''' <remarks></remarks>
        Public SmoothPct As Double

        ''' <summary>
        ''' Buffers
        ''' </summary>
        ''' <remarks></remarks>
        Public Total01, Total02, Total03, Total04, total05 As Double

        ''' <summary>
        ''' TsModel.TotalAbsValueObserved, over all Time Series of Node graph
        ''' </summary>
        ''' <remarks></remarks>
        Public TotalAbsValueObserved As Double

        ''' <summary>
        ''' TsModel.TotalAbsValueForecast, over all Time Series of Node graph
        ''' </summary>
        ''' <remarks></remarks>
        Public TotalValueAbsForecast As Double
        Public TotalAbsMASEoverall As Double
        Public WeightedMASEoverall As Double
        ''' <summary>
        ''' TsModel.TotalAbsValueOutliers, over all Time Series of Node graph
        ''' </summary>
        ''' <remarks></remarks>
        Public TotalAbsValueOutliers As Double
        Public WeightedOutliersIncidencePct As Double

        ''' <summary>
        ''' Granularity value
        ''' </summary>
        ''' <remarks></remarks>
        Public Granularity As Integer

        Public Sub New(ByVal _NodeName As String, ByVal _NodeID As Integer, ByVal _ParentNode As NodeCls, ByVal _Entities As List(Of Integer), ByVal _ConfidencePct As Short, ByVal _iDDvTarget As Short)

            NodeName = _NodeName
            NodeID = _NodeID
            ParentNode = _ParentNode

            ' A node without a parent gets ParentNodeID 0, so a parent whose NodeID is 0 cannot be
            ' told apart from no parent by this field alone.
            If IsNothing(ParentNode) Then
                ParentNodeID = 0
            Else
                ' Copied once; assigning a different ParentNode later does not update
                ' ParentNodeID.
                ParentNodeID = ParentNode.NodeID
            End If
            ' The list is stored, not copied, so later changes made by the caller show up in this
            ' node.
            Entities = _Entities
            ConfidencePct = _ConfidencePct
            iDDvTarget = _iDDvTarget

            ' TsList starts empty, while CovariateUsage is not created and stays Nothing until
            ' assigned.
            TsList = New List(Of TsCls)

        End Sub

    End Class 'NodeCls


#End Region 'Config

    
#Region "Enum"

''' <summary>
''' Values follow declaration order from 0 (dbl is 0, int is 1); the brackets only escape the names,
''' and reordering changes any stored numeric value.
''' </summary>
Public Enum TsDataTypeEnum
    [dbl]
    [int]
End Enum

Public Enum TsTypeEnum

    ''' <summary>
    ''' Smooth
    ''' </summary>
    ''' <remarks></remarks>
    [smooth]

    ''' <summary>
    ''' Intermittent
    ''' </summary>
    ''' <remarks></remarks>
    intermittent

    ''' <summary>
    ''' Discontinued
    ''' </summary>
    ''' <remarks></remarks>
    discontinued

End Enum

''' <summary>
''' Unknown is 0, the value an unassigned field of this type holds.
''' </summary>
Public Enum TsSamplingEnum

    [Unknown]
    [Day]
    [Week]
    [Month]
    [Bimonth]
    [Quarter]
    [TriAnnual]
    [Half]
    [Year]

End Enum

''' <summary>
''' Entries of BtsLearningCls.EnabledOutputs; values follow declaration order from 0, so inserting a
''' member shifts every later value.
''' </summary>
Public Enum BeamWriteToEnum

    Forecast
    IntervalLower
    IntervalUpper

    MAE
    MASE
    MAPE
    MSE

    Outlier
    Labelling
    ModelInfo

End Enum

''' <summary>
''' models_competition is 0 and is what an unassigned field of this type holds.
''' </summary>
Public Enum BtsGlobalMethodEnum

    models_competition

    ''' <summary>
    ''' previously called Seasonality
    ''' </summary>
    ''' <remarks></remarks>
    naive_season

    ''' <summary>
    ''' previously called naive
    ''' </summary>
    ''' <remarks></remarks>
    naive_normal

End Enum

''' <summary>
''' Values follow declaration order from 0, so CombinazioneCasi2e3 is 3.
''' </summary>
Public Enum OutlierNatureEnum

    ''' <summary>
    ''' Variazione di un periodo in acuto con uno o più valori anormali
    ''' </summary>
    ''' <remarks></remarks>
    ValorePuntuale

    ''' <summary>
    ''' Caso di spostamento del livello medio della serie, 
    ''' rilevabile di solito dalla differenza tra due valori contigui
    ''' </summary>
    ''' <remarks></remarks>
    DifferenzaTraDueValoriContigui

    ''' <summary>
    ''' LiveLa
    ''' </summary>
    ''' <remarks></remarks>
    DifferenzaStagionale

    ''' <summary>
    ''' Le classi 2 e 3 possono verificarsi contemporaneamente
    ''' </summary>
    ''' <remarks></remarks>
    CombinazioneCasi2e3

End Enum

#End Region 'Enum

End Namespace
