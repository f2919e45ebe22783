Option Strict On
Option Explicit On
Option Infer On

Namespace Syslog
#Region "Enumerations"

    ':Source: http://tools.ietf.org/html/rfc5424

    ''' <summary>
    ''' Syslog facility enumerations.
    ''' </summary>
    Friend Enum FACILITY_TYPES
        '0             kernel messages 
        '1             user-level messages 
        '2             mail system 
        '3             system daemons 
        '4             security/authorization messages 
        '5             messages generated internally by syslogd 
        '6             line printer subsystem 
        '7             network news subsystem 
        '8             UUCP subsystem 
        '9             clock daemon 
        '10            security/authorization messages 
        '11            FTP daemon 
        '12            NTP subsystem 
        '13            log audit 
        '14            log alert 
        '15            clock daemon 
        '16            local use 0  (local0) 
        '17            local use 1  (local1) 
        '18            local use 2  (local2) 
        '19            local use 3  (local3) 
        '20            local use 4  (local4) 
        LocalUse4 = 20
        '21            local use 5  (local5) 
        '22            local use 6  (local6) 
        '23            local use 7  (local7) 
    End Enum

    ''' <summary>
    ''' Syslog severity enumerations.
    ''' </summary>
    Friend Enum SEVERITY_TYPES
        'Value     Severity 
        '0         Emergency: system is unusable 
        Emergency '= 0
        '1         Alert: action must be taken immediately 
        Alert '= 1

        '2         Critical: critical conditions 
        Critical '= 2

        '3         Error: error conditions 
        [Error] '= 3

        '4         Warning: warning conditions 
        Warning '= 4

        '5         Notice: normal but significant condition 
        Notice '= 5

        '6         Informational: informational messages 
        Info '= 6

        '7         Debug: debug-level messages 
        Debug '= 7

    End Enum

#End Region
End Namespace
