' Gathers machine facts by sampling them on a BackgroundWorker thread into private string fields,
' which the read-only properties return as they are. Each value is fetched through Read, so a
' source that fails empties only its own field; Wmi and CpuLoad supply the WMI and
' performance-counter values. Callers may read the properties from any thread at any time and get
' the last finished sample. GetOperatingSystemArchitecture is the only property computed on each
' call, and BLMain.GameKey uses it to choose the registry path.
Imports System.ComponentModel
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Threading

''' <summary>
''' System values for the System tab. UpdateSystemInfo starts _bgwUpdateSystemInfo, which
''' refreshes them every second until CancelSysInfoUpdates is set and then raises bwExited(True).
''' Values only Windows keeps come from its registry or WMI; where those can't be read the value
''' stays empty and the others go on.
''' </summary>
Public Class BLSystemInformation

    ''' <summary>
    ''' Public so a form can handle its events directly; RunWorkerAsync throws
    ''' InvalidOperationException while the worker is still busy, so UpdateSystemInfo must not be
    ''' called again until bwExited has been raised.
    ''' </summary>
    Public WithEvents _bgwUpdateSystemInfo As New BackgroundWorker
    ''' <summary>
    ''' Polled only once per cycle, so after it is set the loop ends only when the current refresh
    ''' and its one-second sleep are over.
    ''' </summary>
    Public CancelSysInfoUpdates As Boolean = False

    ''' <summary>
    ''' Raised from RunWorkerCompleted, which BackgroundWorker delivers on the synchronization
    ''' context of the thread that started it, or on a pool thread when there is none.
    ''' </summary>
    Public Event bwExited(ByVal isExited As Boolean)

    Private Const WindowsKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion"
    ''' <summary>
    ''' Only processor 0 is read, so name and clock speed describe the first processor alone.
    ''' </summary>
    Private Const CpuKey As String = "HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0"

    ''' <summary>
    ''' Written by the worker thread on each refresh and read by the getters below; they hold
    ''' Nothing, not "", until the first refresh has finished.
    ''' </summary>
    Private _osName, _osInstallDate, _osUpTime, _processCount, _depAvailable, _dep32Apps, _depDrivers As String
    Private _cpuName, _cpuSpeed, _cpuCores, _cpuLoad, _mainboard, _videocard As String
    Private _networkName, _networkBandwidth, _networkMac, _totalRam, _availableRam As String
    ''' <summary>
    ''' Created on first use and kept across refreshes, because a processor-time counter needs two
    ''' samples: its first NextValue returns 0, and each later call gives the load since the
    ''' previous one, about a second here.
    ''' </summary>
    Private _cpuCounter As PerformanceCounter

    Public Sub UpdateSystemInfo()
        ' Cleared before the start so that a worker stopped earlier can be run again.
        CancelSysInfoUpdates = False
        _bgwUpdateSystemInfo.RunWorkerAsync()
    End Sub

    Private Sub _bgwUpdateSystemInfo_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles _bgwUpdateSystemInfo.DoWork
        ' The flag is checked before each refresh, so one sample is taken even if cancelling comes
        ' straight after the start.
        Do Until CancelSysInfoUpdates
            RefreshValues()
            Thread.Sleep(1000)
        Loop
    End Sub

    ''' <summary>
    ''' Passes True whatever the outcome; e is not examined.
    ''' </summary>
    Private Sub _bgwUpdateSystemInfo_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles _bgwUpdateSystemInfo.RunWorkerCompleted
        RaiseEvent bwExited(True)
    End Sub

    Private Sub RefreshValues()
        Dim nic As NetworkInterface = Nothing
        Try
            ' The first interface that is up and not loopback; when none exists nic stays Nothing,
            ' and the three network getters below throw inside Read and become "".
            nic = Array.Find(NetworkInterface.GetAllNetworkInterfaces(), Function(n) n.OperationalStatus = OperationalStatus.Up AndAlso n.NetworkInterfaceType <> NetworkInterfaceType.Loopback)
        Catch ex As Exception
        End Try

        _osName = Read(Function() My.Computer.Info.OSFullName)
        ' InstallDate counts seconds since 1970-01-01, so 1000000000 reads as 2001-09-09 01:46:40.
        _osInstallDate = Read(Function() New DateTime(1970, 1, 1).AddSeconds(CLng(My.Computer.Registry.GetValue(WindowsKey, "InstallDate", Nothing))).ToString())
        ' TickCount turns negative after about 24.9 days; masking the sign bit keeps the span
        ' positive. For example 90061000 ms formats as "1.01:01:01".
        _osUpTime = Read(Function() TimeSpan.FromMilliseconds(Environment.TickCount And Integer.MaxValue).ToString("d\.hh\:mm\:ss"))
        _processCount = Read(Function() Process.GetProcesses().Length.ToString())
        ' Convert.ToString turns the WMI Boolean into "True" or "False".
        _depAvailable = Read(Function() Wmi("Win32_OperatingSystem", "DataExecutionPrevention_Available"))
        _dep32Apps = Read(Function() Wmi("Win32_OperatingSystem", "DataExecutionPrevention_32BitApplications"))
        _depDrivers = Read(Function() Wmi("Win32_OperatingSystem", "DataExecutionPrevention_Drivers"))
        ' ToString on a missing value throws, which Read turns into "".
        _cpuName = Read(Function() My.Computer.Registry.GetValue(CpuKey, "ProcessorNameString", Nothing).ToString().Trim())
        _cpuSpeed = Read(Function() My.Computer.Registry.GetValue(CpuKey, "~MHz", Nothing).ToString() & " MHz")
        _cpuCores = Read(Function() Environment.ProcessorCount.ToString())
        _cpuLoad = Read(Function() CpuLoad())
        _mainboard = Read(Function() Wmi("Win32_BaseBoard", "Product"))
        _videocard = Read(Function() Wmi("Win32_VideoController", "Name"))
        _networkName = Read(Function() nic.Description)
        ' Speed is in bits per second and the division is integral, so 1000000000 gives "1000
        ' Mbit/s".
        _networkBandwidth = Read(Function() (nic.Speed \ 1000000).ToString() & " Mbit/s")
        _networkMac = Read(Function() nic.GetPhysicalAddress().ToString())
        ' 1048576 bytes per MB with integer division: 17179869184 bytes gives "16384 MB".
        _totalRam = Read(Function() (My.Computer.Info.TotalPhysicalMemory \ 1048576).ToString() & " MB")
        _availableRam = Read(Function() (My.Computer.Info.AvailablePhysicalMemory \ 1048576).ToString() & " MB")
    End Sub

    Private Function CpuLoad() As String
        If _cpuCounter Is Nothing Then _cpuCounter = New PerformanceCounter("Processor", "% Processor Time", "_Total")
        ' Math.Round rounds halves to even, so 12.5 gives "12 %" and 12.6 gives "13 %".
        Return Math.Round(_cpuCounter.NextValue()).ToString() & " %"
    End Function

    Private Shared Function Wmi(ByVal wmiClass As String, ByVal wmiProperty As String) As String
        ' The class and property are joined into the query text; every caller here passes
        ' constants.
        Using searcher As New ManagementObjectSearcher("SELECT " & wmiProperty & " FROM " & wmiClass)
            ' Only the first instance is used, so on a machine with several video controllers only
            ' one name is shown.
            For Each result As ManagementObject In searcher.Get()
                Return Convert.ToString(result(wmiProperty))
            Next
        End Using
        ' Reached when the query returns no instance.
        Return ""
    End Function

    ''' <summary>
    ''' One value; what this machine can't give is left empty.
    ''' </summary>
    Private Shared Function Read(ByVal getter As Func(Of String)) As String
        Try
            ' A getter that returns Nothing is mapped to "" here, and any exception to "" below,
            ' so no getter can stop the refresh.
            Return If(getter(), "")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public ReadOnly Property GetOperatingSystemArchitecture() As Integer
        Get
            ' Reflects the operating system, not the bitness of this process.
            Return If(Environment.Is64BitOperatingSystem, 64, 32)
        End Get
    End Property

    ''' <summary>
    ''' This getter and those below return the latest snapshot without reading the machine again.
    ''' </summary>
    Public ReadOnly Property GetOperatingSystemName() As String
        Get
            Return _osName
        End Get
    End Property

    Public ReadOnly Property GetOperatingSystemInstallDate() As String
        Get
            Return _osInstallDate
        End Get
    End Property

    Public ReadOnly Property GetOperatingSystemUpTime() As String
        Get
            Return _osUpTime
        End Get
    End Property

    Public ReadOnly Property GetProcessCount() As String
        Get
            Return _processCount
        End Get
    End Property

    Public ReadOnly Property IsDepAvailable() As String
        Get
            Return _depAvailable
        End Get
    End Property

    Public ReadOnly Property IsDepEnabled32Apps() As String
        Get
            Return _dep32Apps
        End Get
    End Property

    Public ReadOnly Property IsDepEnabledDrivers() As String
        Get
            Return _depDrivers
        End Get
    End Property

    Public ReadOnly Property GetCpuName() As String
        Get
            Return _cpuName
        End Get
    End Property

    Public ReadOnly Property GetCpuSpeed() As String
        Get
            Return _cpuSpeed
        End Get
    End Property

    Public ReadOnly Property GetCpuCores() As String
        Get
            Return _cpuCores
        End Get
    End Property

    Public ReadOnly Property GetCpuLoad() As String
        Get
            Return _cpuLoad
        End Get
    End Property

    Public ReadOnly Property GetMainboardName() As String
        Get
            Return _mainboard
        End Get
    End Property

    Public ReadOnly Property GetVideocardName() As String
        Get
            Return _videocard
        End Get
    End Property

    Public ReadOnly Property GetNetworkInterfaceName() As String
        Get
            Return _networkName
        End Get
    End Property

    Public ReadOnly Property GetNetworkBandwidth() As String
        Get
            Return _networkBandwidth
        End Get
    End Property

    Public ReadOnly Property GetNetworkMacAddress() As String
        Get
            Return _networkMac
        End Get
    End Property

    Public ReadOnly Property GetTotalSystemRAM() As String
        Get
            Return _totalRam
        End Get
    End Property

    Public ReadOnly Property GetAvailableSystemRAM() As String
        Get
            Return _availableRam
        End Get
    End Property

End Class
