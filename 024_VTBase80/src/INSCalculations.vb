Imports System.Runtime.InteropServices


<Guid("2FA31E8C-DEC6-4D11-A63B-19CA301E7D0A")> _
   Public Interface INSCalculations

#Region "Calculation Identifier and Term"

    ReadOnly Property Name() As String
    ' Name of calculation

    ReadOnly Property UniqueID() As String
    '   unique id to match calc with name provided by dev
    '   will be used to look up untranslated user name from DB
    '   to insure persistent translation

    Property Term() As enuTerm
    ' Indicates if the values being returned represent a short-, intermediate-, or long-term value.

#End Region

#Region "Calculation Parameters and Developer Notes"

    ReadOnly Property NumParameters() As Short
    ''' <summary>
    ''' ParameterValue is indexed by Integer, while NumParameters and every array index in this
    ''' interface are Short.
    ''' </summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single

#End Region

#Region "Returned Data Arrays and Per-Record Trend Line Data"

    ''' <summary>
    ''' NumArrays bounds nArrayIndex for all the per-array members below, and each takes that
    ''' index as Short.
    ''' </summary>
    ReadOnly Property NumArrays() As Short

    ' Returned data subroutines are used to retrieve a particular set of calculated values as
    ' contained in an integral data array. Use these functions by requesting the number of
    ' returned data arrays, their names (descriptions), and the size of each array.
    '
    ' The names can provide useful information to the developer on the order of the array when
    ' presenting data to the user in a tabular or list format.

    ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    ''' <summary>
    ''' Each array reports its own record count. An lRec that is valid for one array is not
    ''' necessarily valid for another.
    ''' </summary>
    ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    ''' <summary>
    ''' These are settable one record at a time. SetArraySingleData and its siblings below
    ''' replace a whole array in one call.
    ''' </summary>
    Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
    Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
    Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date

    ' Return all data values from a particular array as either Single, Integer, or Date
    Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
    Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
    Function ArrayDateData(ByVal nArrayIndex As Short) As Date()

    ' A calculation object may return a data array or arrays that should not have a value for
    ' every bar record.  Several examples include:
    '
    '   A moving average by use of the period which produces a value only once every "period" bars,
    '   indicating several records which would not be advisable to display
    '   A gap (jump) of zero or more bars between different modes of a pattern (pattern further in
    '   the future than the current date)
    '
    ' In order to avoid having to dimension an array to numrec rows, when only a very few (#trends)
    ' are available, the NS object contains the following functions which allow the storage of up
    ' to two trend lines, the upper and lower, for each record number.  The use of these functions
    ' is not required in order to use the charting component; however, these trend line are always
    ' plotted if present and the chart user can add, edit or delete the trend lines on a per-chart,
    ' per-calculation basis.
    '
    ' UpdateOrder determines which "line" (the upper or the lower) should be updated first or alternatively
    ' if the developer doesn't care which order, a flag that indicates that the chart object should keep track
    ' of which trend line was updated last and alternate which is updated first based on this information.

    ReadOnly Property UpdateOrder() As Integer
    ''' <summary>
    ''' This is addressed by bar record, whereas TrendLineData takes an index into the trend
    ''' lines themselves.
    ''' </summary>
    ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
    Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine

#End Region

#Region "Calculation Method - Calculates all Data based on Open Price"

    ' If a calculation object is going to return more than one array of data, it is recommended that
    ' the Calculate overload with the PointAndFigure calculations not be implemented, even though
    ' it is defined here.  Do *NOT* return more than one subtype of each object per disjoint PNF
    ' series based on data set; calculations based on both the +3 and the +1 boxrate should be
    ' rendered as separate objects.
    Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)

    ' Value of the PointAndFigure arrays if calculated are stored and retrieved from the avn file;
    ' this allows the return of multiple calculations on differing levels, and subtypes as stored
    ' in the same file.
    ' Point and figure is essentially another chart series; point and figure calculations EDGs would
    ' assume that they are to be paired with a price chart (or perhaps another of the same)
    ' indicator.  As long as this component is viewed as essentially pairing PNF charts with
    ' other charts and indicators, developers shouldn't have too much problem with their code
    ' falling out of line and getting out of "syncs"
    Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, _
                           ByRef nNumColumns As Integer, _
                           ByRef atBoxes() As CPNFBox, _
                           ByRef nNumBoxes As Integer, _
                           ByRef afData()() As Single)

    ' Utility function used to copy the object...
    Function Clone() As INSCalculations

    ' Because the default implementation of setting and getting the data modes and trend lines are
    ' inefficient; allow for bulk load of supplemental data as found in the avn file.
    Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)

    ''' <summary>
    ''' ByRef lets the implementer keep or replace the caller's array. The caller should not
    ''' reuse it afterward as if it were a private copy.
    ''' </summary>
    Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)

    Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)

    ''' <summary>
    ''' bUpper and lTrendLineRec address a line the same way as TrendLineData, so a value read
    ''' there can be written back here.
    ''' </summary>
    Sub SetTrendLineData(ByVal bUpper As Boolean, _
                        ByVal lTrendLineRec As Integer, ByRef nData As VTBase80.tTrendLine)

#End Region

End Interface
