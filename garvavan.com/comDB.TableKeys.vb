' Finds and caches the key columns of database tables in the shared DBKeyHash collection, then
' formats them as markup, ORDER BY, join-condition or count text. When the cache is empty, it is
' first filled from a built-in encoded list. After that, getKeyWhere fills it lazily: for an
' unknown table it runs sp_helpindex on the configured connections and stores the chosen index's
' columns through addKeyList. getKeyFld reads only the cache, so it finds a table only after
' seeding or an earlier getKeyWhere call has stored it. getKeyList reads index columns straight
' from the server schema, or through webQuery, and never touches the cache.
Option Compare Text
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports garvavan.com.src.webApiEnums


Partial Public Class comDB
    ''' <summary>
    ''' Resolves the table's key columns, caching them on first use, and returns text chosen by
    ''' lMode: 2 markup, 3 an ORDER BY clause, 10 a join condition, 11 the key count, 15 the first
    ''' key field, 20 the entry's keyName. Any other mode returns an empty string.
    ''' </summary>
    Public Shared Function getKeyWhere(ByVal lDB As Integer, ByVal lMode As Integer, ByVal lTableid As String) As String
        Dim i As Integer
        Dim lKeyWord As String
        Dim lKeyList As String = ""
        Dim lKeyWhere As String = ""
        Dim sb As StringBuilder
        Dim db1 As DBIdxCls
        ' The mode text with "A" appended is only used in the error message at L4, e.g. mode 10
        ' gives "10A".
        Dim lMode1 As String = Format(lMode, "") & "A"
        Dim ary() As String, ary1() As String
        Dim x As Integer
        ' The cache is seeded only while it holds no entries, so the built-in list is decoded at
        ' most once per empty cache rather than on every call.
        If DBKeyHash.Count = 0 Then
            If sQxeTime > 0 Then
                setTimeTick(1)
            End If
            ' getQxeEncode mode 2 decodes the embedded text, which is then split on line feeds.
            ' Each non-blank line holds a table id and its comma-separated key fields separated by
            ' "|", and is handed to addKeyList.
            ary = Split(getQxeEncode(2, "~|636DC03H43UicTnCf4QO5aUomMjS7VgRY6E+2bag5vCRQIaOqVEbKMH5KNNWPbDRGlw0AAu66elNwJMfePiq28RsZo1XNeWF1jWRr9IwLGp2U2jXzuFQ8Cxozd/a/jpvz/BKwdQk5ZmAots6WLRvDv9S3An5nah3BB9nSseFjKays45ueaDdD2hR9U9RAf8BkM1FzbE84uDODy5shRSMJMTH96D72bC+yrRbwtyuFThsTZJA2u1+x0F1K5z5Z+3l1s0eoeSlZ0IN+HiIkiAplZCNYuO47250BrYra8fT6YxW7ACA0kZ8+eSD9G8z8JcbuW5Gx99ahvtP5fHWzudKYY3Uq7RnvD99jxUqR0dCLkmrLdhduH9UJM7n69kZkasWiKKGJP8Gqe9ATiqSWLwfEj8SCNBSuiC/l7O58hKfHbm4wALxYTOf4+59YLuitkyosCNZMJYHM2ec5iwxhG5ODovwOVHSIycytZ3lr4UyjHP58WyFYSteeu8hRMDLSabeWha4nA9FYfkHsT0IMpO2OX6UOeGvMMXK8kM4DP6LXPCEXYAqnm06GSWAYpJfuJc1KxkWRQrVVssdRDmtWVMG4qcplghDEH4YBsJIdgHpcZg/JbKBiFIVurY0gOpt/YchI/pYXKKVGQJr8xAWDvJYo8bgrXaTj7ypAHBRltSUFD8ZC1aoRMDFIrxY+hoEeg2UUAxO8i171MItd0OYh+jVtul16jY3WswSps1GwlukjXSaYY6jQwpKhGvPg3ux3EooS3TEV3sBUKODErmRsolevTAC7EXKhnr9BwfyjjFecXJnE9Ouv3ivoV1I602wdwPRt4e2q5NDmEqn8s1V7kSFpCyheXcBoIJ5di5evbjwafkF4t+3btEhw+Z+KIKIqLcYxC5pooqktA0PHbdcKU2aMj+dwE6K/lQCO2EKzGSikJHkVGkB0iK65CVc2WqoS6UL23rHAxR5uDXtORINMPQUidk2YfM9bU0+Qqa7I/wSYNwFgOq4d4QVMz75lDHkr1Nes8TPZI1sZV9SJfWitYUGim16fhyNCZyAArT0eBu5hOJmemA59GK65CVc2WqoS6UL23rHAxRjp15RKiMIRvQIRbuFhZkk+tp4SYm1vcSBQHJXSbxTeKbHY0h+B6x7msPAg5UDHG9l4BB3f7nKMdfMTGNqbu+YegFA/Ye1OwQvzH/HO7XiUW+4Y2WIP45tuTNTFbRr8XvTH9K3QZL5gcZfqSJOxmyonxXxRuELVjYB21RmcjvscrNnHFF7PoOih69JoMosLAVET39JmKuwftJIlpEQIFbQJcP7SrihFABfTFfUDE1xn2Xc/AAMZORURJa2oYDfmmQ4qVwjp8ijrfgIqSZYy/cOpt7KO6UEU6/S2WmXKPwqeDHqg6ybDRmRIpwPoQj9qks93NBFrLyFONEyHFV2JwhHTDdUmKaWn3L965hmoLyEdo4dpWAaXyKR9xCqyXZT51VHuM+1BmNips2uDDzdAGY3H+oNjfriSQwoIQmITPfANBapNm/aGVF/Y0kc8mLQ206cGkkJ3tvUxLzlN9oAscEiPE3aR6HcwhJCIxmhydMwBbKpzNI1l2dc9NCX0ChD8bd50c2g5CSEIq3S2OLeYjC7Wf/vIG7oBefq272R/njEGCDZ2TfoLlgtA2AxcFv9DfmVaAxFUH6NPGFsI2c0kAHtObq60RHeQs0Ntnqj3UFd4C4jJLVZqaaJLuYLRojTcanCrGwwWHTa6xjb9RMsJKoAZNX4zll7HbZcMegXjkSk9VdZPBQ/RWh2KFebtJ/r9VzjALCouIi49qjbg1VufMVtB7jZejrShDfc0nVcl4Te40hMiefoheTV3u9E9EjGoFJV70DbklwSi9Mzq9+lLMuMsJJIFEw1u9LRpOSViFKdZqWhV2JNtyvqDtoN/YZy9omO0y2EFxozHerucT9S82Q9DuvMLCIP6JVDvbo9giL0pkr9cQE/9jGGhFitWfazgqktnV2BM0kIL635shBm6JUQQPbsAges2FYIRP3AQ+xWPGk1cQdSfkynuRosE3Vur6YIUEqktYqTiibBYxKUuQumMb7D92nSQPGT7egWT+i2Zh/1z6OHFV01T5VEEMXtzvcK7yLvPUJ3PP3we3fcm+ox+HDKuuPh06dNG3+xAS9lNV6rwcBTgJVYdfM6HE/x8moQaD4ONJTfk/hisdu+vE7PsD3zG8QDmHveZOV3Vi29fvubbVIolODafcIm44ncTbncm9P0TOjPhxUwZ/Cq74UqmSS+JLFxg3XRPXOcc46WD6Jb9AVt7P9PvqkZc5zv4yotOdX6tcNUywjy92YTLAeqxpKzEhgw6Fun7VSbxgAN4rHKNNeIeTWFwI+Gl/4Lx3LGH1jzFi6Kle10eAipX0iMBU88Sa0BLUjgHR4V2/aWpYevJVp3nQjENln58gPgIMFmuozwx7Ef33489udONHGpyTczW6dqC41kYBu9CnhLLgDG08DtJPqxYLxRxSuuEQo3OJKa6Z0q92WF2GTVK8D+Qccu9+5R3MxK7MmW1Wa5Ccukqxc8tUcVHeRjcBGEjKXHryVad50IxDZZ+fID4CDBdNNi93EfRdla2U9Mu2py9puLcH3AeY4MMu5mEsP/wtpCIl2YEIHmGTGkonR3XQd3VTbFy1VlwXyAk8g8oN54VQz3jLkrJGc7plcl3mgvT+KgJcSOT0XPmdKOE4jxJ1Uv9zZMlRkyXg6lb9Vu41DHYJEpesnX1GWbX/2YrazGP1GRBhXGv606HXkb0aqCfKFaycHHTHw5f/MnDCPnOVjOhfJ5LJIHpAy85Gkrn9waqj/yjQH1nDIKIrYNlQdSNNWKULtzS0zZ4KtUBEpnGC61wqCM4MsCbmQeBOD5Itwk4kLl/8AATIILkRhRHeiCNGsfFuaeXJTsKkVXf89gD+PyUkkWyRNbOsf6LPv0kd8mbmIWmM0/mwY0u3oGTU3VTYcWF6Ze5T4jsu/OuKcJinsjWezoLq+yDGhRWLbbzdYZk3GTrikW9IKeokEAWJrKiyV+rHGXWMjwqynbqAascslkiPtLyFbZ15+RgZuCh2KHjqKHlFUdhRSvyrMHq88XgtTkELO08M2EZn7YiCefbeFn2CmmhmNchgksrRqL9g03dmHUQIUovBFXXDCUd42uchT/2M8LO1XlbBfoUmMCIswOIe3tLJumRyC3P3sVtn/4rRW+rKba61KtJsbHjJ2p76gAqKr1hQkvApb3Xd3KIhNjM/Lz2OkB4xD8BEreVK80WDE4+DmXB6c9INuK0abRBgXF3ab4JX/TkWcVqOlPDy+nfKS2RgoKde8IeH1S4Yr7SyBuXDXt25GQoT3GbbbpVjFk8wB/1sLzd6xBknvdo6DS9wfNdaYY+ikne3EEdQzy7WZUparW5NTZbrqHXciUqfsqTc1zwWA3JyKbFsA79MDgUdW4FfE5Cc8DADVWTHjcVcY7wdouREvdC2SgZ6RPDNxw+4gOiiOI7PBQiAIa5YjjKWiQfRSXFI4S/j+2TBtXFQU9UaEPifQD2NMb7fqAs7FLiSIJysMf9dy78EWLhm0nIePtNN/qjvsdrvDuyYyigI5tMYCPLxfyOs/sZDCs4RTyO8HaLkRL3QtkoGekTwzccPuIDoojiOzwUIgCGuWI4ylokH0UlxSOEv4/tkwbVxUFPVGhD4n0A9jTG+36gLOxS4kiCcrDH/Xcu/BFi4ZtJyHyTdRivYssXmqVvG+II6s4Ap45NJVYO/di28wOaDBsIL6ef/AXPIE0hfjmFQdhwLK7PhEwP1HDYxRngM1R4jBCVMQ91RCcHAWBHIE16JLg1ywToNT051NTNqWEt5x7fecfw8A065NO7hjGiUQUB+p1cUamA17tEsFmMSwLqWd5zk2o3c1K7o112uZFtWdAx2X0zDM+hYjBEj85qDnGZGIxWCOTEzV1xuMWxVxptot/cUb/mzSgrZ+rI7lFFQXcUyES3Lw3CtenBLx8NIx/aafWiNZhILD70pxe1An15iMoKRX29qqGd25Dph2ZCzX0NK0+TP1GMH+gKVMA+4dA91XhjWNWB5s3RPDn1z/hQWfvgQYcWW+EuvyGwbgHGqX6n4k01yPAn3HIHCFIRT6Z4PELxy1ll4iR3+NdjioBLhWbiCypvnHzLFuDaOGyejBbUfbpGHofXmAibHE7wFfKR4+xhM22xPlHCNioh23aus+uChiLeHb3fPEMmHQqpV2bHhc4yxTixhUVhecrNAJwIJudySIJysMf9dy78EWLhm0nIfdPQFvx6WMsYU0ia+A91Unig+qIwC2cyodKZpyco/DBU7iNMFUQuXSnbBriXzIWjJKPNZ7i1PwHfVvIUvCP7QIRDMRjGJzq4DFPN16g3NbpvVMxEaoZv7WZX27yYOvN87np+gxA7NFmYOksHfvHv8x5XsqgdRHeOrAyttbtqRwzEI4aVLW5MId20JIRoV572D+NeP1xAY1CJaQCPQbfbky8LGB8XEWZQrYE+b9AbMXlWSba8s4JrbSopfVOTOy3EFrPmqmQx6Y1ISY1dPPxUGOBALUA+vYZd2zEeSc6YTHVQda8U/0asVK21nRuvLWc+T6CPVsrwBGlxS6Er3nfvYWRTIlsIls1yTckHhSgLJJDMU6p1C17ecYZAAltqiIQBU9lfUnUaULv69T8/ZYFwS+QaD4ONJTfk/hisdu+vE7Pvl48330+9p6MG8nYHCOQpMREVUI8cY0yGDX2n9mUL29rXnrvIUTAy0mm3loWuJwPRWH5B7E9CDKTtjl+lDnhrzDFyvJDOAz+i1zwhF2AKp5yrLm7mH3Q3kIeqW/sik2bOWc3nwU0xsAwK/HuX4Mw4+BHeI4MNnLrbo+Y1yZbsRw0xKe9cPpUP2HNykfJCw4rWimeHvTq8HOnkCUoJbdKTHu9Szr8RWOQFO1VXfAp/GTyTfjv2rKREyZyA+AhRvfRJDI4JKIfIrCzN62fjAvnvhJ8yeSDUxd+VH/gw8RH3cYue+Y0No2qIQEU16/VUR90+IA81M/K8N6VWGHgVEEuaWXVPPepQeH6o7QcS8/t6s1eqH8e3tDbcDQrQStXxvlRLDs0PmcqsTHqfvY4hYsD5IBps9V8bdexr6eg7YnwI0sppoZjXIYJLK0ai/YNN3Zh1ECFKLwRV1wwlHeNrnIU/9jPCztV5WwX6FJjAiLMDiHt7Sybpkcgtz97FbZ/+K0Vvqym2utSrSbGx4ydqe+oAIRPqCqb235shUcseMDvWyZBmh2D+bVAaOZEHgjagdFehERVQjxxjTIYNfaf2ZQvb2teeu8hRMDLSabeWha4nA9FYfkHsT0IMpO2OX6UOeGvMMXK8kM4DP6LXPCEXYAqnnKsubuYfdDeQh6pb+yKTZsaJ9k/ZO4YixAtJkcBoDurNMSnvXD6VD9hzcpHyQsOK1opnh706vBzp5AlKCW3Skx7vUs6/EVjkBTtVV3wKfxk8leDOs6hkLuI9rGJ+JVKnlEW/iyKtH7GMcWH8cwBHqGvE+WJ3n7vfHeemvcFWa4Adt4kCRh0Ielftxp7RWXQEnMfEsvE8iHOEEX7qNewR0xKh+ym5gW1vdrZdJMzD61+MWt/Ckh/3gcXaVJHhPivKRpnoHOuGn98iHIRlpTq5G3bl2HgPKcGRvBGWNzw9Q5TjjrMchaD+SMcIHMu6iTEP2uG78XzZNzNdfAIhkOFVRU/1cZUY4hu6g5UTu7MxOg49xOqN95XZVBaUZY05WHuOJH9GW4R+KEswnF6MjPWtCU0bBYLqKejiyG+99Iuvws37B/AGcCWwg0TOxm9PVUu0W22v2yjOSSD14zNmje9LJ0DcGNRlXjvvcT/J/ZF7fLOLfRYzDI/z/fiu8T2xikgTu/fqoSnmxKWC15ehYS5Q6UStyQOwL/L9KOq8ZN4uVikDIJSzqQn/9D/LXVpkZts1+uxlbP/4aZz3B0y3+hT6dhg4IinIjLHWJTnMI6tJdpDPjUEfG4OAuHSK9wGTTo0GdXCJwvWymdOydP+mLil2wAejO5d7T37EwUUlFnIhDCgCkqZMQsCyafVenhwp9B34KPuBFxwxOhq6RWAdSjzAqx9MNvb4ANYQrj4HALW1kMFw9EiWdMRxYm9DuEit8BftVINq20Q4Umq9jLRnMJOAk9lrrOBoX+8BG/09WlpReucl6ex+Ah7NW4+hJ/8HjPiZnyKnelxvhgs3rFU3ZqjJVFDoU5Ifm8CtZ1W1pmE6zHYQ2lcZvPYVOwctDbNfGQUU/JBbBUptLeNJLsGfAmnP4EhQQ05ZrbVXzPSHct9KiUoSv36BQMe+DU9PpP53BG1oLedyijxjkSkZtZvaS0Hwy0jqCmLj/mOASkbmOY2q4YSuE4ISIG3RAhC8Qu+8/+WgXnXUTVvghnWRDpI5Q1Lm2O4qc6IDU49RCQYSxjQO3sOqmI4h8S9h3AtCJFu7HwgSmK9qz++j5Pcl2dXvDAGGm1Ew4M0nNq5Otxy/4wUVhxOpYmAu0xWXX0JtG3KwC4Ac8j528HLTKb7KPPEdKyi9+KlKaa/ecfDUfxuySUuMG2d0edIbISQTDxxrp8u5SOHfwyCUs6kJ//Q/y11aZGbbNfPcKqyKhpvBZcloIP3t+CflwF7UQD4TuH8FhGLH5ld7wO86NA9qVC/D3QHlUBzY7UTO6l4cIQ8OCs9VXtK0qVzatuBCw4kUSBpMZNoaAtrvaPoL3vgFm6mPiVVdAspCAGeYjvWat1evmO+YYgPRbqe3BOSw9VrSvXF+MC7wfIqigjDhqhZC0cSQjmhS3VrtKPem4QVOe9QsMaLChpKH0eSjp3x5CeMlVb0uCLVP2w3lESa2F5Rb/Y/N0zBNGVbtIQfatXH1V3Y22ZNJ9qN7uTa0ADojyciOi//Cjb7iEA4L/xEZBqEFlKy+hhGNKYUcpF9SLEM1g+HR0vzMs7qlII6XzVxunw5uLl06LGzQAjagaDy5bgIThMii1B04wQfUlOnYGVnTKICgqAQln2Ulx4kc8K3V2EOeVonxed5GZKzA3Zl+mCiahP2nvCyYXg0YJw9Pp9r0Z1wl/8hj7244FjhCDRcb8dDeSafxOqjZ9gVzIqijbf4w9z637dLalRzc8CUbJrqpbCbNvkQULZ+fx4nX9K1zVCkb8fViQszKD4Iphvf0VcZ/Iiz+rKJSPKPRd4ue+Y0No2qIQEU16/VUR90+IA81M/K8N6VWGHgVEEuaWXVPPepQeH6o7QcS8/t6s1ZeDF5fJZ5LJz/7k6wvEqBecrqBiAUHFVuffFW8RS1yx4Y0KdVWr1LVEPK4PlGyKkRGyjB+SjTVj2w0RpcNAALqsXXfU4YTNdEgcDIYVP13W1K567PbGgMGsQNcWfJ760zbgM4t2Tlq5FuYo2NJX7CaDuxFkrUP5JNKT8fZWDUd3Y+bx2k36VrfP8T4l681yvmWBwSGVC1EYEHD9HixokkcLxWQizT9KbtiPDs0HVtNvKms7akfo+S/WUBnY8qCNzznsra4/MFcqakH/VSOyEiMQRe+OyrmKCgKJBnUXdtF7yMn8/Vm8wamz0et6ggUld"), Chr(10), -1, vbTextCompare)
            For i = 0 To UBound(ary)
                If Not String.IsNullOrWhiteSpace(ary(i)) Then
                    ary1 = Split(ary(i), "|", -1, vbTextCompare)
                    addKeyList(ary1(0), ary1(1))
                End If
            Next
        End If
        ' Lowercasing here makes cache lookups and the keys stored below use one spelling of the
        ' table id.
        lTableid = LCase(lTableid)
        ' From here on, any runtime error jumps to L4, which reports it and resumes with the
        ' statement after the one that failed.
        On Error GoTo L4
        ' sp_helpindex is the SQL Server procedure that lists a table's indexes, one row per
        ' index, with the index keys as comma-separated text in column 2.
        If Not DBKeyHash.Contains(lTableid) Then
            lKeyWhere = "sp_helpindex " & lTableid
            For i = 1 To 5
                If Not IsNothing(DBSet(i)) Then
                    ' The first connection is always tried. A later connection is tried only if
                    ' its connection string is not already part of the text gathered in lKeyList
                    ' and no key word has been found yet. A connection that duplicates an earlier
                    ' one takes the Else branch instead.
                    If i = 1 OrElse (InStr(lKeyList, DBSet(i).connect, vbTextCompare) = 0 AndAlso Len(lKeyWord) = 0) Then
                        lKeyList = lKeyList & DBSet(i).connect
                        If tableOpenNoErr(i, 91, lKeyWhere, "") Then
                            Dim lDtTab As DataTable, lRow As DataRow
                            lDtTab = tableGetSource(91)
                            For Each lRow In lDtTab.Rows
                                ' Priority order: first an index whose name contains "pkey", then
                                ' one whose description contains "unique", then simply the first
                                ' index listed. Matching ignores case.
                                If InStr(1, lRow(0), "pkey", vbTextCompare) > 0 Then
                                    lKeyWord = Trim(lRow(2))
                                    Exit For
                                End If
                            Next
                            If Len(lKeyWord) = 0 Then
                                For Each lRow In lDtTab.Rows
                                    If InStr(1, lRow(1), "unique", vbTextCompare) > 0 Then
                                        lKeyWord = Trim(lRow(2))
                                        Exit For
                                    End If
                                Next
                            End If
                            ' When the table has no index at all, this loop does not run and
                            ' lKeyWord stays empty, so the table is cached with zero key fields.
                            If Len(lKeyWord) = 0 Then
                                For Each lRow In lDtTab.Rows
                                    lKeyWord = Trim(lRow(2))
                                    Exit For
                                Next
                            End If
                            ' The lookup stops at the first connection whose query succeeds. If
                            ' the open fails, the loop goes on to the next configured connection.
                            addKeyList(lTableid, lKeyWord)
                            Exit For
                        End If
                    Else
                        ' This stores an empty key list for the table. addKeyList ignores tables
                        ' that are already present, so no later connection in this loop can
                        ' replace that entry.
                        addKeyList(lTableid, "")
                    End If
                End If
            Next
        End If
        Select Case lMode
            ' For keys wa01 and wa02 this yields "<key><f>wa01</f></key><key><f>wa02</f></key>".
            ' It returns an empty string if the table is not cached.
            Case 2
                sb = New StringBuilder()
                If DBKeyHash.Contains(lTableid) Then
                    db1 = DBKeyHash.Item(lTableid)
                    With db1
                        For x = 0 To .count - 1
                            sb.Append("<key><f>").Append(.keyfld(x)).Append("</f></key>")
                        Next
                    End With
                End If
                Return sb.ToString()
            ' For keys wa01 and wa02 this yields " order by wa01,wa02", with a leading space so it
            ' can be appended directly to a query.
            Case 3
                sb = New StringBuilder()
                If DBKeyHash.Contains(lTableid) Then
                    db1 = DBKeyHash.Item(lTableid)
                    With db1
                        For x = 0 To .count - 1
                            If x = 0 Then
                                sb.Append(" order by ")
                            Else
                                sb.Append(",")
                            End If
                            sb.Append(.keyfld(x))
                        Next
                    End With
                End If
                Return sb.ToString()
            ' Mode 10 joins the table to an alias b on every key field. Mode 11 returns just the
            ' key count as text.
            Case 10, 11
                'and b.wa01=log_table.wa01  
                sb = New StringBuilder()
                If DBKeyHash.Contains(lTableid) Then
                    db1 = DBKeyHash.Item(lTableid)
                    With db1
                        If lMode = 11 Then
                            Return Format(.count, "")
                        End If
                        For x = 0 To .count - 1
                            sb.Append(" and ").Append(lTableid).Append(".").Append(.keyfld(x))
                            sb.Append("=b.").Append(.keyfld(x))
                        Next
                    End With
                    lKeyWhere = sb.ToString()
                    If Len(lKeyWhere) > 0 Then
                        ' Mid from position 5 drops the first four characters " and". For table
                        ' orders with keys wa01 and wa02, the result is " orders.wa01=b.wa01 and
                        ' orders.wa02=b.wa02".
                        lKeyWhere = Mid(lKeyWhere, 5)
                    End If
                End If
                Return lKeyWhere
            ' Returns whatever is stored in the first key slot of the cached entry.
            Case 15
                If DBKeyHash.Contains(lTableid) Then
                    Return DBKeyHash.Item(lTableid).keyfld(0)
                End If
                Return ""
            Case 20
                If DBKeyHash.Contains(lTableid) Then
                    db1 = DBKeyHash.Item(lTableid)
                    Return db1.keyName
                End If
                Return ""
        End Select
        Return ""
    L4:
        ' Error messages are suppressed for table ids containing "sys", compared without regard to
        ' case.
        If InStr(1, lTableid, "sys", vbTextCompare) = 0 Then
            stdForm.setMessage(9, lTableid & "鍵值設定錯誤2 (" & lKeyWhere & ")" & lMode1 & Err.ToString)
        End If
        ' Execution continues at the statement after the one that failed. For example, a failure
        ' while reading the index rows still lets the chosen mode produce its text from whatever
        ' was cached.
        Resume Next
    End Function

    ''' <summary>
    ''' Stores the table's key fields in a new cache entry unless the table id is already present,
    ''' so the first registration for a table wins. The id is stored exactly as given; getKeyWhere
    ''' lowercases it before calling.
    ''' </summary>
    Public Shared Sub addKeyList(ByVal lTableid As String, ByVal lIdList As String)
        If DBKeyHash.Contains(lTableid) = False Then
            Dim i, j As Integer
            Dim db1 As DBIdxCls
            j = 0
            db1 = New DBIdxCls()
            With db1
                ' Empty pieces are skipped and the rest are trimmed, so "wa01, wa02,,wa03" stores
                ' wa01, wa02 and wa03 in slots 0 to 2 with count 3.
                Dim lList() As String = Split(lIdList, ",", -1, vbTextCompare)
                .table = lTableid
                For i = 0 To UBound(lList)
                    If Len(lList(i)) > 0 Then
                        .keyfld(j) = Trim(lList(i))
                        j = j + 1
                    End If
                Next
                .count = j
                If DBKeyHash.Contains(lTableid) = False Then
                    DBKeyHash.Add(db1, lTableid)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Lists the index columns of a table, grouped by index name prefix, as lines of the form
    ''' "name:+col1+col2". Connection modes 0 and 1 read the SQL Server schema, mode 3 uses
    ''' webQuery, and any other mode returns an empty string. On an exception it shows the message
    ''' and returns what was built so far.
    ''' </summary>
    Public Shared Function getKeyList(ByVal lDB As Integer, ByVal lTableid As String) As String
        Dim j As Integer
        Dim dt1 As DataTable
        Dim pri_table As String = ""
        Dim lKeyList As String = ""
        Dim lRow As DataRow
        Dim lary As String()

        Dim sb As New StringBuilder
        Try
            Select Case DBSet(lDB).mode
                Case 0, 1
                    Dim conn As New SqlConnection With {.ConnectionString = DBSet(lDB).connect}
                    conn.Open()
                    ' The IndexColumns schema returns one row per column of every index on the
                    ' connection, so rows are filtered by table name here. The = comparison
                    ' ignores case under Option Compare Text.
                    dt1 = conn.GetSchema("IndexColumns")
                    ReDim lary(20)
                    For Each lRow In dt1.Rows
                        If lRow("table_name") = lTableid Then
                            ' Each entry looks like "pkorders_01#wa01". The two-digit ordinal
                            ' makes the text sort put column 2 before column 10, for ordinals up
                            ' to 99.
                            lary(j) = lRow("constraint_name") & "_" & Format(lRow("ordinal_position"), "00") & "#" & lRow("column_name")
                            j = j + 1
                            If j Mod 10 = 0 Then
                                ReDim Preserve lary(j + 10)
                            End If
                        End If
                    Next
                    ' After this ReDim the array holds j real entries plus one Nothing slot.
                    ' Array.Sort places Nothing first, which is why the loop below reads indexes 1
                    ' to j.
                    ReDim Preserve lary(j)
                    Array.Sort(lary)
                    conn.Close()
                    conn = Nothing
                    For i As Integer = 1 To j
                        ' The group name is the text before the first underscore.
                        ' "pkorders_01#wa01" gives group "pkorders" and contributes "+wa01", and a
                        ' new group starts a new output line.
                        lKeyList = Mid(lary(i), 1, InStr(lary(i), "_") - 1)
                        If lKeyList <> pri_table Then
                            If Len(pri_table) > 0 Then
                                sb.AppendLine()
                            End If
                            sb.Append(lKeyList).Append(":")
                            pri_table = lKeyList
                        End If
                        sb.Append("+").Append(Mid(lary(i), InStr(lary(i), "#") + 1))
                    Next
                ' For web-mode connections, the list comes from webQuery request 30 with the table
                ' id as the second element.
                Case 3
                    Dim lAry1(0)() As Byte
                    sb.Append(webQuery(lDB, 30, {Nothing, lTableid, ""}, lAry1))
            End Select
        Catch ex As Exception
            showDBMessage(ex.Message, "")
        End Try
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Passes 1 as the leading integer to the overload that takes an integer, a table id and a data
    ''' row.
    ''' </summary>
    Public Shared Function getKeyWhere(ByVal lTableid As String, ByVal lDataRow As DataRow) As String
        Return getKeyWhere(1, lTableid, lDataRow)
    End Function

    ''' <summary>
    ''' Copies the cached key fields of the table into lFld and returns their count. Only modes 0
    ''' and 1 are handled, and only the cache is read. It returns 0 and leaves lFld untouched when
    ''' the mode differs or the table is not cached.
    ''' </summary>
    Public Shared Function getKeyFld(ByVal lMode As Integer, ByVal lTableid As String, ByRef lFld() As String) As Integer
        Dim j As Integer
        On Error Resume Next
        lTableid = LCase(lTableid)
        Select Case lMode
            Case 0, 1
                If DBKeyHash.Contains(lTableid) Then
                    Dim db1 As DBIdxCls = DBKeyHash(lTableid)
                    With db1
                        ' The array gets count + 2 slots, so the slots after the copied fields
                        ' stay Nothing. Callers should use the returned count rather than the
                        ' array length.
                        ReDim lFld(.count + 1)
                        For j = 0 To .count - 1
                            lFld(j) = .keyfld(j)
                        Next
                        Return .count
                    End With
                End If

        End Select
        Return 0
    End Function
End Class
