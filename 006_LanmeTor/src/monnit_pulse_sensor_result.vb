''' <summary>
''' Holds one sensor reading as plain properties, each backed by a private field with no validation
''' or conversion. Values are stored exactly as assigned. Dates, data and plot values stay strings,
''' and nothing here parses them. Instances are reached through the result field of
''' monnit_pulse_sensor_info.
''' </summary>
Public Class monnit_pulse_sensor_result

    Private mDataMessageGUID As String
    Public Property DataMessageGUID As String
        Get
            ' In a VB Get block, assigning to the property name sets the value returned, so this
            ' returns the backing field unchanged; every property below repeats the pattern.
            DataMessageGUID = mDataMessageGUID
        End Get
        Set(ByVal value As String)
            mDataMessageGUID = value
        End Set
    End Property

    ''' <summary>
    ''' Integer backing fields like this one read as 0 until assigned, so an unset reading cannot be
    ''' told apart from a real zero.
    ''' </summary>
    Private mSensorID As Integer
    Public Property SensorID As Integer
        Get
            SensorID = mSensorID
        End Get
        Set(ByVal value As Integer)
            mSensorID = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, with no date parsing or format check, so any string is accepted.
    ''' </summary>
    Private mMessageDate As String
    Public Property MessageDate As String
        Get
            MessageDate = mMessageDate
        End Get
        Set(ByVal value As String)
            mMessageDate = value
        End Set
    End Property

    Private mState As Integer
    Public Property State As Integer
        Get
            State = mState
        End Get
        Set(ByVal value As Integer)
            mState = value
        End Set
    End Property

    Private mSignalStrength As Integer
    Public Property SignalStrength As Integer
        Get
            SignalStrength = mSignalStrength
        End Get
        Set(ByVal value As Integer)
            mSignalStrength = value
        End Set
    End Property

    ''' <summary>
    ''' Voltage is the only Double property; every other numeric reading is an Integer.
    ''' </summary>
    Private mVoltage As Double
    Public Property Voltage As Double
        Get
            Voltage = mVoltage
        End Get
        Set(ByVal value As Double)
            mVoltage = value
        End Set
    End Property

    Private mBattery As Integer
    Public Property Battery As Integer
        Get
            Battery = mBattery
        End Get
        Set(ByVal value As Integer)
            mBattery = value
        End Set
    End Property

    ''' <summary>
    ''' String backing fields stay Nothing until set, so callers reading Data or DisplayData should
    ''' allow for that.
    ''' </summary>
    Private mData As String
    Public Property Data As String
        Get
            Data = mData
        End Get
        Set(ByVal value As String)
            mData = value
        End Set
    End Property

    Private mDisplayData As String
    Public Property DisplayData As String
        Get
            DisplayData = mDisplayData
        End Get
        Set(ByVal value As String)
            mDisplayData = value
        End Set
    End Property

    ''' <summary>
    ''' PlotValue and PlotValues are separate fields, and setting one never updates the other.
    ''' </summary>
    Private mPlotValue As String
    Public Property PlotValue As String
        Get
            PlotValue = mPlotValue
        End Get
        Set(ByVal value As String)
            mPlotValue = value
        End Set
    End Property

    Private mMetNotificationRequirements As String
    Public Property MetNotificationRequirements As String
        Get
            MetNotificationRequirements = mMetNotificationRequirements
        End Get
        Set(ByVal value As String)
            mMetNotificationRequirements = value
        End Set
    End Property

    Private mGatewayID As Integer
    Public Property GatewayID As Integer
        Get
            GatewayID = mGatewayID
        End Get
        Set(ByVal value As Integer)
            mGatewayID = value
        End Set
    End Property

    ''' <summary>
    ''' Although their names are plural, DataValues, DataTypes, PlotValues and PlotLabels each hold
    ''' a single string, and nothing here splits them.
    ''' </summary>
    Private mDataValues As String
    Public Property DataValues As String
        Get
            DataValues = mDataValues
        End Get
        Set(ByVal value As String)
            mDataValues = value
        End Set
    End Property

    Private mDataTypes As String
    Public Property DataTypes As String
        Get
            DataTypes = mDataTypes
        End Get
        Set(ByVal value As String)
            mDataTypes = value
        End Set
    End Property

    Private mPlotValues As String
    Public Property PlotValues As String
        Get
            PlotValues = mPlotValues
        End Get
        Set(ByVal value As String)
            mPlotValues = value
        End Set
    End Property

    Private mPlotLabels As String
    Public Property PlotLabels As String
        Get
            PlotLabels = mPlotLabels
        End Get
        Set(ByVal value As String)
            mPlotLabels = value
        End Set
    End Property

End Class
