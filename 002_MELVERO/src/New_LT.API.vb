''' <summary>
''' Because this is a Module, the enums below are promoted to the namespace and can be named
''' without the module name, e.g. MELVERO.Actions.
''' </summary>
Module modEnums
#Region "Enums"
    ''' <summary>
    ''' modEnums has no access modifier, so it is Friend: every enum below can be named anywhere in
    ''' this assembly without qualification, but none is visible to other assemblies. Actions holds
    ''' seven consecutive values, DatabaseCheck = 0 to System = 6, matching CheckAction member for
    ''' member.
    ''' </summary>
    Enum Actions
        DatabaseCheck = 0
        Ping = 1
        TCP = 2
        UDP = 3
        SNMP = 4
        Perf = 5
        System = 6
    End Enum
    ''' <summary>
    ''' The IDs run without gaps from 1 to 16, so any Integer outside 1..16, including the 0 held by
    ''' an unset variable, matches no member, and Enum.IsDefined returns False for it.
    ''' </summary>
    Enum AgentCommandIDs
        cmdStatus = 1
        cmdFinishCommand = 2
        cmdInventory = 3
        cmdGetSchedule = 4
        cmdAlert = 5
        cmdGetConfig = 6
        cmdSmart = 7
        cmdConfig = 8
        cmdSaveLogs = 9
        cmdReport = 10
        cmdProbeConfig = 11
        cmdProbeDeviceStatus = 12
        cmdProbeDeviceInventory = 13
        cmdProbeDeviceConfig = 14
        cmdProbeAlert = 15
        cmdGetTemplate = 16
    End Enum
    ''' <summary>
    ''' Values are neither ascending nor bit flags: ShutDown = 1 and Reboot = 2 sit between LogOff =
    ''' 0 and PowerOff = 8, while Suspend = -1 and Hibernate = -2 are negative, so a test such as
    ''' value &gt;= 0 separates those two from the other four.
    ''' </summary>
    Enum RestartOptions
        LogOff = 0
        PowerOff = 8
        Reboot = 2
        ShutDown = 1
        Suspend = -1
        Hibernate = -2
    End Enum
    ''' <summary>
    ''' With no explicit values, VB numbers members from 0 in declaration order: SystemBox = 0,
    ''' TaskOpen = 3, CRMURL = 10. Inserting or reordering a member shifts every later number, which
    ''' changes the meaning of any value already stored as a number.
    ''' </summary>
    Enum ConfigOutlookItems
        SystemBox
        AppSystem
        AppInterface
        TaskOpen
        TaskOpenHigh
        TaskOpenDue
        TaskFinish
        TaskFinishHigh
        TaskFinishDue
        TaskSystem
        CRMURL
    End Enum
    ''' <summary>
    ''' Each member is a distinct power of two from 1 to 32768, so actions combine with Or and are
    ''' tested with And: Email Or Pager = 2 + 4 = 6, and (6 And Pager) &lt;&gt; 0 is True. All
    ''' sixteen together make 65535. The type lacks the Flags attribute, so ToString on a combined
    ''' value gives "6", not member names.
    ''' </summary>
    Enum AlertAction
        RaiseAlert = 1
        Email = 2
        Pager = 4
        Voice = 8
        Fax = 16
        Print = 32
        File = 64
        Messenger = 128
        InstantMsg = 256
        Script = 512
        Ticket = 1024
        RaiseWarning = 2048
        RaiseInformation = 4096
        CustomAlert1 = 8192
        CustomAlert2 = 16384
        CustomAlert3 = 32768
    End Enum
    ''' <summary>
    ''' Implicit numbering from Continuous = 0 gives Once = 1, Second = 2 and so on to Tenth = 10,
    ''' so after Continuous each member's number equals its ordinal word; Continuous is also the
    ''' value of an unassigned variable of this type.
    ''' </summary>
    Enum AlertStyles
        Continuous
        Once
        Second
        Third
        Fourth
        Fifth
        Sixth
        Seventh
        Eighth
        Ninth
        Tenth
    End Enum
    ''' <summary>
    ''' Same names and numbers as Actions, 0 to 6, but a distinct type, so with Option Strict On
    ''' moving a value from one to the other needs an explicit CType.
    ''' </summary>
    Enum CheckAction
        DatabaseCheck = 0
        Ping = 1
        TCP = 2
        UDP = 3
        SNMP = 4
        Perf = 5
        System = 6
    End Enum
    ''' <summary>
    ''' Only the first six carry explicit values; _IN and Between continue the count as 7 and 8. No
    ''' member has 0, so the default value of an unset Comparors variable matches none of them.
    ''' </summary>
    Enum Comparors
        Equals = 1
        NotEquals = 2
        GreaterThan = 3
        LessThan = 4
        Contains = 5
        AnyThing = 6
        _IN
        Between
    End Enum
    ''' <summary>
    ''' Numbered 1 to 11 by implicit increment from Windows7 = 1 (VISTA = 2, WinXP = 4, LINUX = 10,
    ''' BASIC = 11). The values are consecutive rather than powers of two, so they cannot be
    ''' Or-combined: VISTA Or Win2003 is 2 Or 3 = 3, which is Win2003 alone.
    ''' </summary>
    Enum Compatiblity
        Windows7 = 1
        VISTA
        Win2003
        WinXP
        Win2000
        WinNT
        WinME
        Win98
        MAC
        LINUX
        BASIC
    End Enum
    ''' <summary>
    ''' The bit values 1, 2, 4 and 8 combine, so Read Or Change Or Insert Or Delete = 15 and a value
    ''' of 5 means Read plus Insert, unlike the ordinals of Permissions below.
    ''' </summary>
    Enum Permission
        Read = 1
        Change = 2
        Insert = 4
        Delete = 8
    End Enum
    ''' <summary>
    ''' Members are numbered 1 to 93 in sequence with no gaps or repeats, so they are ordinals, not
    ''' bits: 1 Or 2 gives 3, which is commandshistory, not allelse together with appshistory.
    ''' </summary>
    Enum Permissions
        allelse = 1
        appshistory = 2
        commandshistory = 3
        computershistory = 4
        driveshistory = 5
        processeshistory = 6
        spywarehistory = 7
        agentshistory = 8
        agents = 9
        agentalerts = 10
        alerts = 11
        clients = 12
        commands = 13
        computers = 14
        config = 15
        contacts = 16
        defragmentation = 17
        drives = 18
        locations = 19
        users = 20
        errmsgs = 21
        ipcountry = 22
        ipprotocol = 23
        ipservices = 24
        logs = 25
        network = 26
        printers = 27
        processes = 28
        schedule = 29
        scheduledcommands = 30
        smartattributes = 31
        software = 32
        services = 33
        availableapps = 34
        errorlogs = 35
        groups = 36
        smartattributenames = 37
        reports = 38
        autostartup = 39
        autostartupdefs = 40
        datacache = 41
        dynamicclients = 42
        virusScanners = 43
        routers = 44
        links = 45
        timeslips = 46
        tickets = 47
        ticketdata = 48
        documents = 49
        passwords = 50
        projects = 51
        usershistory = 52
        remotecommands = 53
        agentgroups = 54
        autofixignore = 55
        agentignore = 56
        orderparts = 57
        quotes = 58
        networkdevices = 59
        extrafield = 60
        extrafielddata = 61
        agentcommands = 62
        agentcomputerdata = 63
        auditactions = 64
        commandactions = 65
        configbackup = 66
        configoutlook = 67
        customcommands = 68
        custommenus = 69
        customtabs = 70
        diskcleanup = 71
        hotfixes = 72
        hotfixmaster = 73
        networkdrives = 74
        processlist = 75
        sensorchecks = 76
        ticketdatatypes = 77
        ticketstatus = 78
        timecategory = 79
        timers = 80
        tweaks = 81
        users_extend = 82
        applicationblacklist = 83
        applicationwhitelist = 84
        failedemails = 85
        informationbase = 86
        licensemanagement = 87
        productkeys = 88
        probealerts = 89
        snmptraps = 90
        syslogtraps = 91
        mactable = 92
        regions = 93
    End Enum
    ''' <summary>
    ''' Hexadecimal &amp;H80 to &amp;H8B is 128 to 139; every value fits in one unsigned byte and
    ''' lies above the 1..16 range of AgentCommandIDs.
    ''' </summary>
    Enum LTServiceCommands
        UpdateSchedule = &H80
        SendInventory = &H81
        SendDrives = &H82
        SendProcesses = &H83
        SendSpyware = &H84
        SendApps = &H85
        SendEvents = &H86
        SendPrinters = &H87
        SendStatus = &H88
        SendScreen = &H89
        SendServices = &H8A
        AnalyzeNetwork = &H8B
    End Enum
    ''' <summary>
    ''' Repeats LTServiceCommands name for name and value for value, then adds WriteLastContactDate
    ''' = &amp;H8C (140), so a number converted between the two types keeps its name except 140,
    ''' which exists only here.
    ''' </summary>
    Enum LTSvcCommandIDs
        UpdateSchedule = &H80
        SendInventory = &H81
        SendDrives = &H82
        SendProcesses = &H83
        SendSpyware = &H84
        SendApps = &H85
        SendEvents = &H86
        SendPrinters = &H87
        SendStatus = &H88
        SendScreen = &H89
        SendServices = &H8A
        AnalyzeNetwork = &H8B
        WriteLastContactDate = &H8C
    End Enum
    ''' <summary>
    ''' There is one member for every integer from -12 to 12, twenty-five in all, so any Integer in
    ''' that range converts to a defined member and declaration order matches numeric order; values
    ''' outside the range have no member.
    ''' </summary>
    Enum TimeZones
        Y_Yankee_Time_Zone = -12
        X_X_ray_Time_Zone = -11
        HAST_Hawaii_Aleutian_Standard_Time_North_America = -10
        AKST_Alaska_Standard_Time_North_America = -9
        PST_Pacific_Standard_Time_North_America = -8
        MST_Mountain_Standard_Time_North_America = -7
        CST_Central_Standard_Time_North_America = -6
        EST_Eastern_Standard_Time_North_America = -5
        AST_Atlantic_Standard_Time_North_America = -4
        ADT_Atlantic_Daylight_Time_North_America = -3
        O_Oscar_Time_Zone = -2
        N_November_Time_Zone = -1
        WET_Greenwich_Mean_Time = 0
        CET_Central_European_Time = 1
        EET_Eastern_European_Time = 2
        EEST_Eastern_European_Summer_Time = 3
        D_Delta_Time_Zone = 4
        E_Echo_Time_Zone = 5
        F_Foxtrot_Time_Zone = 6
        CXT_Christmas_Island_Time = 7
        AWST_Australian_Western_Standard_Time = 8
        AWDT_Australian_Western_Daylight_Time = 9
        AEST_Australian_Eastern_Standard_Time = 10
        AEDT_Australian_Eastern_Daylight_Time = 11
        M_Mike_Time_Zone = 12
    End Enum
    ''' <summary>
    ''' Implicitly numbered csSchedule = 0 through csServices = 10 (csDrives = 2, csHotFixScan = 8),
    ''' so the values can index an eleven-slot zero-based array, and any reordering moves them.
    ''' </summary>
    Enum ScheduleItems
        csSchedule
        csSystem
        csDrives
        csProcess
        csSpyware
        csSoftware
        csEvent
        csPrinters
        csHotFixScan
        csNetAnalysis
        csServices
    End Enum
    ''' <summary>
    ''' Only rString is explicit; rBinary, rDWord and rMulti follow as 2, 3 and 4, and since 0 is
    ''' not a member an unset RegistryTypes value is undefined.
    ''' </summary>
    Enum RegistryTypes
        rString = 1
        rBinary
        rDWord
        rMulti
    End Enum
    ''' <summary>
    ''' Explicit anchors mix with implicit members, each unmarked one being one more than the line
    ''' above. Update = 1 runs unbroken to getServices = 28; FastTalk restarts at 35, leaving 29 to
    ''' 34 unused.
    ''' </summary>
    Enum RemoteCommandIDs
        Update = 1
        Execute
        Install
        Upload
        DownLoad_LT
        DownLoad
        Dir
        MkDir
        RemDir
        MoveDir
        Redirect
        DnsLookup
        Ping
        ipRenew
        ipConfig
        getEvents
        getHardware
        getProcesses
        getSpyware
        getDiskInfo
        getSoftware
        UpdateSchedule
        RegRead
        RegWrite
        RegDelete
        INIRead
        INIWrite
        getServices
        ''' <summary>
        ''' ProcessFilter follows as 36; EventFilter jumps to 38, skipping 37, and AutoStartupDelete
        ''' and AutoStartupDeleteBoot become 39 and 40.
        ''' </summary>
        FastTalk = 35
        ProcessFilter
        EventFilter = 38
        AutoStartupDelete
        AutoStartupDeleteBoot
        ''' <summary>
        ''' getPrinters sets 43, skipping 41 and 42; the run then continues without gaps to Suspend
        ''' = 70, for example KillProcess = 48, WakeOnLan = 64, Reboot = 68.
        ''' </summary>
        getPrinters = 43
        printCancelAll
        printResume
        printDefault
        printTest
        KillProcess
        SaveTextFile
        ReadTextFile
        MoveFile
        DelFile
        CopyFile
        EjectCD
        Message
        MapDrive
        FindFile
        Service_Start
        Service_Stop
        CloseCD
        PlaySound
        PingLTS
        WaitForFile
        WakeOnLan
        IEOpenPage
        Hibernate
        Logoff
        Reboot
        Shutdown
        Suspend
        ''' <summary>
        ''' MasterPC = 72 leaves 71 unused; GET_ScreenShot, RP_Kill and RP_SendCommand take 73 to
        ''' 75.
        ''' </summary>
        MasterPC = 72
        GET_ScreenShot
        RP_Kill
        RP_SendCommand
        ''' <summary>
        ''' Sniff = 77 skips 76, and from here implicit numbering runs unbroken to RunAsAdmin = 120
        ''' (PortScan = 80, WindowsUpdate = 83, InstallHotFix = 100, ZipFiles = 114). Inserting a
        ''' member inside this run renumbers everything after it.
        ''' </summary>
        Sniff = 77
        Identify_OS
        Scan4Hosts
        PortScan
        qPing
        DoAnalysis
        WindowsUpdate
        LocalAgentMon
        LocalAgentMonRemove
        Defrag
        ScanDisk
        PerformanceCounter
        ScheduleTask
        RunProgram
        UninstallApp
        TestCPS
        ShareDir
        UnShareDir
        AddUser
        ChangePassword
        SNMPString
        InstallEvvalin
        UpdateEvvalin
        InstallHotFix
        ScanForHotFixes
        BackupSystem
        InstallTweak
        UninstallTweak
        ChangeServerAddress
        UpdateProbeDevice
        TFTPSend
        SNMPSET
        SNMPWalk
        ToggleProbe
        ChangeServiceLogin
        CheckFile
        LocalEvvaLin
        ZipFiles
        GetPortString
        ShadowProtectControl
        ShadowProtectCreate
        ShadowProtectEdit
        RunAsUser
        RunAsAdmin
        ''' <summary>
        ''' From here each member is numbered explicitly, 200 to 210, then iDelay = 298 and
        ''' iFlushAndSend = 299, all above the 1 to 120 range of the run before.
        ''' </summary>
        iSendScreenshot = 200
        iRemote_Success = 201
        iSendSnifferLog = 202
        iSubmitReport = 203
        CleanDisk = 204
        SendDirectoryCache = 205
        SendRegistryCache = 206
        SendDriveCache = 207
        SendRegKeyCache = 208
        LabVNC = 209
        LockDown = 210
        iDelay = 298
        iFlushAndSend = 299
    End Enum
    ''' <summary>
    ''' Every member carries an explicit value from 0 to 20 with none skipped, and Other = 0 is also
    ''' what an unset variable holds.
    ''' </summary>
    Enum PrinterCapablities
        Other = 0
        Color = 1
        Duplex = 2
        Copies = 3
        Collation = 4
        Stapling = 5
        Transparency = 6
        Punch = 7
        Cover = 8
        Bind = 9
        Black_and_White = 10
        One_Sided = 11
        Two_Sided_Long = 12
        Two_Sided_Short = 13
        Portrait = 14
        Landscape = 15
        Reverse_Portrait = 16
        Reverse_Landscape = 17
        Quality_High = 18
        Quality_Normal = 19
        Quality_Low = 20
    End Enum
    ''' <summary>
    ''' Nine bit values from 1 to 256 that Or together into one Integer, e.g. FastTalk Or LockDown
    ''' Or Master = 1 + 4 + 16 = 21; all nine set gives 511. These FastTalk and ProcessFilter bits
    ''' are 1 and 2, while the RemoteCommandIDs members of the same names are 35 and 36.
    ''' </summary>
    Enum Flags
        FastTalk = 1
        ProcessFilter = 2
        LockDown = 4
        EventFilter = 8
        Master = 16
        MonitorEnabled = 32
        LocalAccount = 64
        ProbeEnabled = 128
        ShadowProtect = 256
    End Enum
    ''' <summary>
    ''' ToLowerUpperFirst is declared last yet holds 0, so it is the value of any FormatStringType
    ''' variable never assigned; the other three are 1 to 3.
    ''' </summary>
    Enum FormatStringType
        URLEncode = 1
        RemoveBadChar = 2
        RemoveFormatingChar = 3
        ToLowerUpperFirst = 0
    End Enum
    ''' <summary>
    ''' Normal = 0 is the only member, so every unset IncidentType is Normal and any other number is
    ''' undefined.
    ''' </summary>
    Enum IncidentType
        Normal = 0
    End Enum
    ''' <summary>
    ''' States run 0 to 4 in declaration order; a fresh variable starts as Pending, and a test such
    ''' as status &gt;= Success picks out exactly Success and Failed.
    ''' </summary>
    Enum CmdStatus
        Pending = 0
        Issued = 1
        Executing = 2
        Success = 3
        Failed = 4
    End Enum
    ''' <summary>
    ''' Each value is a port number, e.g. FTP = 21, HTTP = 80, HTTPS = 443, with None = 0 as the
    ''' default; a port that has no member still casts to this type, and ToString then returns its
    ''' digits.
    ''' </summary>
    Enum KnownPorts
        None = 0
        TCPMUX = 1
        RJE = 5
        ECHO = 7
        DISCARD = 9
        SYSTAT = 11
        DAYTIME = 13
        QOTD = 17
        Message = 18
        CHARGEN = 19
        FTP = 21
        SSH = 22
        Telnet = 23
        SMTP = 25
        RSFTP = 26
        QMS = 35
        TIME = 37
        Route = 38
        Resource = 39
        Graphics = 41
        Host = 42
        WHOIS = 43
        TACACS = 49
        DNS = 53
        MTP = 57
        Gopher = 70
        Finger = 79
        HTTP = 80
        Torpark = 81
        Kerberos = 88
        HOSTNAME = 101
        ISO = 102
        Remote = 107
        POP = 109
        POP3 = 110
        SUNRPC = 111
        ident = 113
        SFTP = 115
        UUCP = 117
        SQL = 118
        NNTP = 119
        EPMAP = 135
        NetBIOSNS = 137
        NetBIOSS = 139
        IMAP4 = 143
        BFTP = 152
        SGMP = 153
        DMSP = 158
        SNMP = 161
        SNMPTRAP = 162
        Print = 170
        BGP = 179
        AppleTalk = 201
        ''' <summary>
        ''' [The] here and [exec] below are escaped identifiers; the brackets are not part of the
        ''' names, which read The and exec.
        ''' </summary>
        [The] = 209
        IPX = 213
        MPP = 218
        IMAP = 220
        ESRO = 259
        BGMP = 264
        Apple = 311
        TSP = 318
        IMMP = 323
        Rpc2portmap = 369
        ClearCase = 371
        AURP = 387
        LDAP = 389
        UPS = 401
        Direct = 411
        SLP = 427
        HTTPS = 443
        SNPP = 444
        MSDS = 445
        ' Windows file sharing 
        KPasswd = 464
        ISAKMP = 500
        [exec] = 512
        Login = 513
        'rlogin UNIX utility 
        rsh = 514
        'rshell 
        Line = 515
        efs = 520
        NCP = 524
        RPC = 530
        AOL = 531
        netnews = 532
        commerce = 542
        klogin = 543
        kshell = 544
        AFP = 548
        RTSP = 554
        Remotefs = 556
        email = 587
        FileMaker = 591
        TUNNEL = 604
        IPP = 631
        ' Internet Printing Protocol 
        LDAPS = 636
        MSDP = 639
        LDP = 646
        DHCP = 647
        RRP = 648
        DTCP = 652
        AODV = 654
        sun = 665
        ACAP = 674
        'Application Configuraton Access Protocol 
        MS = 691
        ' Exchange 
        Hyperwave = 692
        IEEE = 695
        OLSR = 698
        Access = 699
        EPP = 700
        LMP = 701
        IRIS = 702
        SILC = 706
        TDP = 711
        TBRPF = 712
        SMQP = 720
        kerberosadm = 749
        Console = 782
        CMP = 829
        iSCSI = 860
        rsync = 873
        Samba = 901
        'Samba SWAT? 
        VMware = 902
        SofaWare = 981
        ' Checkpoint 
        NAS = 991
        SOCKS = 1080
        RMI = 1099
        KPOP = 1109
        Perceptive = 1176
        Kazaa = 1214
        ' Fasttrack P2P protocol 
        TGP = 1223
        ' TGP P2P protocol 
        Nessus = 1241
        'Nessus Deamon 
        Xbiim = 1313
        ''' <summary>
        ''' menandmice and WASTE share 1337, as Hosting and SW share 8087 below; VB allows duplicate
        ''' values, but converting 1337 or 8087 back to a name yields only one of each pair, and
        ''' Enum.GetName does not say which.
        ''' </summary>
        menandmice = 1337
        WASTE = 1337
        IBM = 1352
        ' IBM Lotus Notes 
        Computer = 1387
        RGTP = 1431
        MSSQL = 1433
        ' Microsoft SQL 
        Citrix = 1494
        WINS = 1512
        Oracle = 1521
        ' Oracle SQL 
        ingresslock = 1524
        Laplink = 1547
        Novell = 1677
        ' Novell Client 
        Microsoft = 1723
        ' Microsoft PPTP VPN 
        MSN = 1863
        ' MSN Server 
        Macromedia = 1935
        InterSystems = 1972
        ' Intersystems Cache 
        Big = 1984
        ' Big Brother Network Monitoring 
        mobrien = 2031
        knetd = 2053
        Vertel = 2074
        CPanel = 2082
        ' CPanel 
        WebHost = 2086
        ' CPanel Hosting 
        EForward = 2181
        DirectAdmin = 2222
        HP = 2381
        'HP Insight 
        IEC = 2404
        'Iec-104 
        ovwdb = 2447
        RunUO = 2593
        QPasa = 2612
        'Quick Pasa 
        XBT = 2710
        corbaloc = 2809
        WAP = 2948
        ' Wireless Access point 
        Symantec = 2967
        Miralix = 3000
        ' Miralix SMS Gateway 
        gds = 3050
        Xbox = 3074
        ODETTE = 3305
        MySQL = 3306
        Network = 3333
        TermSvcs = 3389
        DAAP = 3689
        ' Digital Audio Access Protocol (Itunes Server) 
        Subversion = 3690
        World = 3724
        ' World of Warcraft Online 
        Ventrilo = 3784
        'Ventrilo VOIP 
        dAmn = 3900
        PrintBuzzer = 4007
        OpenCORE = 4089
        Aleph = 4226
        Inter = 4664
        eMule = 4662
        LysKOM = 4894
        Radmin = 4899
        ' Radmin Remote Desktop 
        Universal = 5000
        ' Universal plug and play (Msft visual studio) 
        Slingbox = 5001
        ' Slingbox 
        Yahoo = 5050
        ' Yahoo Messenger 
        Session = 5060
        ' Session Initiation Protocol (SIP) VOIP 
        ICQ = 5190
        XMPP = 5269
        '  Extensible Messaging and Presence Protocol 
        NAT = 5351
        PostgreSQL = 5432
        Applix = 5495
        VNCREDIR = 5500
        Setiqueue = 5517
        'Seti@home queue server 
        NRPE = 5666
        VNCJAVA = 5800
        Hewlett = 5814
        VNC = 5900
        X11 = 6000
        Gnutella = 6346
        Gobby = 6522
        SANE = 6566
        IRC = 6667
        BitTorrent = 6969
        ''' <summary>
        ''' HTTPP = 8080 and the entries after it are the highest ports listed, ending at Winbox =
        ''' 8291, so every value in this enum is below 65536 and fits a TCP or UDP port field.
        ''' </summary>
        HTTPP = 8080
        HELM = 8086
        Hosting = 8087
        Privoxy = 8118
        SW = 8087
        GoToMyPC = 8200
        Bloomberg = 8220
        Winbox = 8291
    End Enum
#End Region
End Module

Namespace WebControlCenter
    ''' <summary>
    ''' Handler type for the completion event of an asynchronous web service call; the GeneratedCode
    ''' attribute ties it to System.Web.Services proxy generation, so hand edits are lost if the
    ''' proxy is regenerated. Its plain AsyncCompletedEventArgs carry only Error, Cancelled and
    ''' UserState, so no result value reaches the handler.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub CommandExecuteCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    ''' <summary>
    ''' Unlike CommandExecute, this handler receives ExecuteCompletedEventArgs, an args type
    ''' specific to the Execute call, instead of the bare AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub ExecuteCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteCompletedEventArgs)

    ''' <summary>
    ''' ExecuteDataTable and the parameterized variants that follow share one signature shape, but
    ''' each delegate is a separate type, so an event declared with one cannot be given an instance
    ''' of another.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub ExecuteDataTableCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteDataTableCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub ExecuteParameterizedDataTableCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteParameterizedDataTableCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub ExecuteParameterizedQueryCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteParameterizedQueryCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub ExecuteParameterizedScalarQueryCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteParameterizedScalarQueryCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub ExecuteSQLLCompletedEventHandler(ByVal sender As Object, ByVal e As ExecuteSQLLCompletedEventArgs)

    ''' <summary>
    ''' FinishSession, like CommandExecute, Import and SetCulture, completes with plain
    ''' AsyncCompletedEventArgs, so the handler learns only, through Error and Cancelled, whether
    ''' the call failed or was cancelled, and reads UserState to match the completion to its
    ''' request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub FinishSessionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub GetFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetFileCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub GetFileListCompletedEventHandler(ByVal sender As Object, ByVal e As GetFileListCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub GetRowsTableCompletedEventHandler(ByVal sender As Object, ByVal e As GetRowsTableCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub GetScreenShotCompletedEventHandler(ByVal sender As Object, ByVal e As GetScreenShotCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub GetValueCompletedEventHandler(ByVal sender As Object, ByVal e As GetValueCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub GetValuesCompletedEventHandler(ByVal sender As Object, ByVal e As GetValuesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub GetValuesTableCompletedEventHandler(ByVal sender As Object, ByVal e As GetValuesTableCompletedEventArgs)

    ''' <summary>
    ''' Import completes without a call-specific args type, as FinishSession does.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub ImportCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    ''' <summary>
    ''' SetCulture also passes plain AsyncCompletedEventArgs to its handler.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub SetCultureCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub TestLoginCompletedEventHandler(ByVal sender As Object, ByVal e As TestLoginCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub UploadFileCompletedEventHandler(ByVal sender As Object, ByVal e As UploadFileCompletedEventArgs)

    ''' <summary>
    ''' VB identifiers are case-insensitive, so GetRowSetCompletedEventHandler would name this same
    ''' type despite the lower-case initial.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")>
    Public Delegate Sub getRowSetCompletedEventHandler(ByVal sender As Object, ByVal e As getRowSetCompletedEventArgs)
End Namespace
