Option Compare Text

Imports garvavan.com

Partial Public Class valsaNor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once when the form opens. It registers key pairs with comDB, then may push or pull a
    ''' newer copy of the program through the work folder. It then reads the XML config into dbList
    ''' and sysList and restores the last system and user ids from the log file. Last, it starts
    ''' Timer1 and draws the first verification image. The update step must stay before the config
    ''' read, because a relaunch ends this process before any config work is done.
    ''' </summary>
    Public Overridable Sub valsaNor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dtab As DataTable
        Dim drow As DataRow
        Dim i As Integer
        Dim sLine, xmlNewFile, dstPath As String

        ' srcPgm starts as the running executable and dstPgm as its copy under the work folder's
        ' garvavan directory; their file versions decide which way an update goes.
        Dim srcPgm As String = Application.ExecutablePath
        Dim dstPgm As String = common.getWorkPath() & "garvavan\valsanor.exe"

        ' From here, a failing statement is skipped instead of ending the load, so a missing file,
        ' table or column just leaves the related values unset.
        On Error Resume Next

        ' The decoded text is split into lines, each expected as "name|value"; a line with no "|"
        ' has no oneKey(1), so its addKeyList call fails and is skipped.
        Dim keyArr() As String = Split(common.getQxeEncode(2, "~|31AASni+b9BK3duEqNyaG1oZYrcL1Flz9GLhfAeBJqLHzvzFe4b7aownvgc/MRG9MYWbWYJ4UucB3E9eHvAJweA4obcPcYAbkxiVsi8M+H9BBgJ2aTJf+vnXNzKt+Tx9h31x7g5qvEUGO+1fEo75OdfvH7Ievnyrb/oBZvLL7B6ultkVg7tCd5UArYPV6pxJuXvf96GZFyYaesj3B7Ue0LqHehtadrWgzeaPflIhNLs2w8h8naKiFTxiyfnL2cWtccopt8Wy2k6EZu9irEDW+lzUMA7AbNUKH8EKQBNS00+EIqMYQh6SGjgV/dx3wPsLUumYEh4a++TGCtVB4mC8vPdAofgwL1iCxQIv7vVkzluF74nYkM8ZynvHQxH+jiJA5Oo2QkOeob0B1+yBc4VQHDegIZXH31ggD5HH2ABnq4qi+zBsUwhTjsNCB9PysvR1drC0gezDPEFGneFmyA7QjZYSnOflvpsuGqE5INhO0JZ5vTY84g1ojyttlNw69vrcnstPj41QE448uHE8ZoKJzecWXtai9NfRh3ApU5aGFr0MpuBvPjMNHTiE7K2DLZAaOy5OSy4CDQTbMGivnFZYESqam+eqJDGw7vlZyTY3bqvjTNSTAdRTegMwaU0y1ThDpf6vHzo4gewDvLzW9ONsuZNWae1axSNK0Z8fBr0dNgQtjKcJTn/31V43G+oWn7rbGLCoz1+3ZJpTEGdR7r/b1Khr1+7j03h0Egx86XA2pZ4mUps4ZYhrvOLJi4031tSpr/MrN85vVqExS6gxitdLJunlo5rXsbWDAXzKvdtd4fMpNoA+quQvgzs3MEmfVAgv9wg/BXXqzwP9Rbj+/rEo7zJY/CDRQwkUM0FDrYd2Xs4F+kJ4tIIw3Zb9+/+w0sLHTCdBKzPGz6dXyBe9ud7WrKG8V9cO5x/133tGNoy1gBsmrBIjE0i/feyGzjgi/HkkRZCoPOINaI8rbZTcOvb63J7LT9IN4UQaZXqQWVHLDKQFOESzaWXTFqvI0P6J5jAZMSs4yI9svWmyVjJ0RPJEyLME/IFMmliLgxGS91O9eiJlZLJGK0xqqwMeyRoeRgy4Rvihw52oqJp/CBXvXRgOches5xdQiwZ3WxzI1VejPHYaQWWrqkl68mI79/mmax4NQ3CpS/G/sX9BUmUlDw4RvztvL9I5ZH0CYKDYn7jjFba7p5QRsXI3+UQc3P47ijRUkFVCnvmW0NZmvANjzbD/ie51Ij/CcdyqiApjjvPnNL0mlN6EvkrS0WGojPETBctTBsqr9LRSMe7R8w5N0DaeZ/rCR/VlDaaAoglP95yhuDMj5h0SQthZThpyFRtLqbVcVhIiTlQjliGv9bFfNbtIxDtvIB+Ewf7We9Ozny80XdXYquY7oYa0Y2FZtGMrGDI2uJ1kFPPTMTArQ+zZitbZmhIiCPkCLdUeRxeGUt6n1gMOtBp22rJVH+Uy5RZhM1b3oWpeHIrmJaB91Lb4feYapCLH3Q1uYVudUDMukQvLuBOZKrFv9Nsujxxpe7OWMECqKlUnkjlgbPUWPKGT9nbNL4EQqLADAa5jyoREcXKZzsuF6uVcg3kEpK5mEX4jU1aBx5/Y2R7He6h8pS0xR16LZLA/np3xieBfRmMpWGjjS+3RB3A+oD9EqitIFmr1Tu+f22YzbWHe+mqaXrE9v65E17knvS2D/Zss0STsw/+idXtw3yLKk2/z6JmhhSuGtVq9ov8J5+AddALbM8dAvLlEyLPj92dYhC023qwfkbfR6q2K9DPGq/PsfNbAI5IxDVKQISLX/JuTPM3OrQng7pT+bxXU99fo6ADE9eFFS81kgOPOCrnR4bb2zaVM5RTJm3oaelAwWYJ4UucB3E9eHvAJweA4oVJwtcJIbjZcup7u/gah9O0ivWGhGYeFRMA3nivRRvgZvcGEXYOKkqwojQTwHP5zQZiHb4tjjKnuwJA/ltFe5gGbt7Z8+NISJKufpwqhykX7zQuvo6/cegd+3qJax7dlgwrbwa4ija7hjBMEML91CgxS8uZWsYdPzwbTbBUSwjdj1Kc3Z0JzR9BNS/P5SjG1FmBfsc23qjMhBLEdF5pl4fXB5HiBYx+AJaPSqPOd+cRLaS52pNN4HG7DdrNbqW3phQ7A6LmF2aKhQvfrAFo0t8nVhwfepDHxCERP83QSCC/PfyAAFk/oGpjg2FzJLaXE/K3iknuVlsGz+IbJXnDVojbm6ZF+H/IKRHSSE5TNdzQfgysnkYhzak4rxkiSjqtJYn8gABZP6BqY4NhcyS2lxPy+JfviBOXG2NEyZwKeRSLWKKcM6yan1DEr3WZO1nKvDh92xWJC+jZ3RriT7pM2VpByr/YHA6i1YEMuRGVW4CfCvG2Tj/D91kgnVYVrhUBDfdZ00Xxecz3uIT1NzilbRselD+PYRisGgQqSnWj7IjqPemeZBm4ZCYCm1lapMhQGjoFMmliLgxGS91O9eiJlZLKvSEX0pUZHCPIi5L6bRG11Z1iELTberB+Rt9HqrYr0M7w/uhhgqM0On0UkVGn8YTQP6E82n9m0fMn7lelC3EKZbr0cZMH+T0k7flA3/SGNH+EZkGIB9ct24XatfxgjaTBDvuXGCiZjckSpn2hQ/51flqCcNrIw9FR5ApFTwIHz4DI9wICeJ12P1vcIFEnjCwREkZwRXIyk92NlytzGLLNTngXOW227TJO7uHVDZ8Novwd7hxL+jua2mI9wcAaHgoiFW2IzqxZtKmHAQBUFeHw/QZj9rYXBMnk4i0fN3tjecIGAkJf6/aCJDLMPjVmomTfj+OId3W/Vb/O0swNllhrk9m5r5kMNOJyF3vtbWy5pJjb+dLkheIkGejhwdMxLrHED4k/4lJSzMmblCr8tsfVA74M0oO9sKcBg56kLYO3gWpQGbK+EHSgSqDHUhnMCMmHayq7fDMou8RGm4i8PKT+ObFynfWFUxGXvYxx6oMiGsVbcttlNPAJuIJqtggh6YhdHMBjbtNEFsyJfvffj5+gHc7p9BkU/MLsCUhS3Eu2gndjVOTLnd7/NzA07viwNGsSSqBovlYytsMMM3HYMsKzDMYGigt8EtmVht6r3WTAnt5DTmjk/ky0DFE1q2D4p5ojim/5usoeuM4IMCrJoYn987YWzy/1lqsZK8Y3tas8YYqyN9iJVzuqI6iSiLiHnQwdDgFXrKxAZ6CjCwqlFP1fj3ngEvfY1EsO6F5nBIXlCyzREUQ6VjhONIPllwc1Lwhwnnz7WdX3MQjwd8Vu4X5VKcNHg+DlC3C+GpbEMtJFMBEQNtu3FJb8TWk1gVOJhcKQPtWX66JDOLDqKOJNQC0sAao3ul3/EIX23PAd7JZ01O58cXOtQos8bXMFCLmBXubpEH6Nfbys9uOCKKDeM8HVp0XcomVWmbL1NrS4FMPwdT09EZbwlii+sAhYZWIa1mU0YrMrYVW3M+PRnYCXuhNVwiSwCv66+IhgnwTGsfPEbzzn+IE8aqJSRt+I1tfuzBe6i2GS89LeazOsVIyh6tznzMM3c+d1cOwGvd2jpqoVKua8B870Jt0Sh0vN3Z3TWROZTFuHsU2fZpPjV2rQu1TVhD6JXVAFZxfsu6qkoUPSo/2+mx3mjXC9Gpbwbp4ZbQ1rFp5j/37jYzUHY8BSfMb5Gao3ul3/EIX23PAd7JZ01O7CtkpWNfx0qFVJ5oLNH8ynljL78Wa+0M/4iCVTcXWnSsQ7Pcj3ptxO0jbLrYS3bAuDC9QfV0+4uW+pvAH/WE4IrqyQ/eTfPLxQ47QdR/q9bEQsj+r9W5xuOnpoeNP1SE9RH/VJ8P4dSWcM0MqEiH78Q292YoyqSCjJkDOfhySKA2nEXl1tygBFjL+A7Cszraye9/LUvStrAGb+Y6YfJpdq6YBbqoNzo3OSbUBzILcGT7J7jbTu62nh9RmhvnkeU0PRjaL54u932sCh79UCqc8u0n1FA9a30VIpgJGjAp8g97KcqWoAGfcwVKRqr16JfcFM1RqUfA1bBK1KNbzEGmM1pqI7FQULFc0YlMpwAVQ2IO8QcryssZtrSWRfwZNt0lkzdcyzMFR88y8AwHV0jS2IoXW4N1uVy6Rf7dEbMpKuLz6pBYncgmN4TdyWNcVW15QQjUyrbmIcbBewMa3sM+BqRRkFaz/70GWz0wH4CtVQMimaLsEkAQxO8ZaAflljNm1mulmzyAIJ9XU5dZI5I5DEpVrwicwu0CAvOmbUvu3LDGafdOFOxF1KgpAW38750RTJXGKrUU6hfPp5ffX5wUKse4YSsKqfqoyNiCViRYq9BPAlNdfZarEEfz8/O+cgcmCxYIIVenQ8dUaTZ907bqtYov/ZbQj20mK96R9CAkPFqd45s2JNv18ZMz8yii2uBNqcoaPS0jP/Xde9JEPDftSXqNCB8SQhHzyBb+OzgED/AZ4IfTpHF0GlJ9xZe9CiwKOSE6xyTVrjV+uXM9mCJBwME1HRtW8XSxgQQXE+LsRNe6pPCPx7XeDhkkGOuhu8OH/PqnrWXrAyY8Co6YJ4rl/Np/xi/buomWH/gr+0rYuL5EujIcfWR9oTdX1d9uwYtPcN5XLeoVNSv4kGEWrlyfG2+v9naDLPIhf7BZD5wLRDBK8KcfXO7kKNXlENm1mmQAcOkVrXByyorZkUALDzlY0jzbXtALs3Sev7H351F2mvn8s/Dk8lA0LiLpRDppiXsRT8T7+eLsbXc8czIgBRAEQ0+Tfr99szA+5h88f7sPtreDMYD4nQaYn3K3VrKaFsLA79bE7qcPGW3prySwc0Q9aLA2aoR9Q0v0Rp5M2xbLQnSLsodNQsUIUlBwplAL8TUKs8aJA2vOI9wv/ywQO7YAHGO2Y8mJNwZC4ZFd2aun8ChzTM70OMHq46tKyznU8GiVMnhSn07SV9f92KM0naiDplkM5VglAmraZFSr9EAIaYBL/Q2iaPjN3CSGMSWblh3zT96ua5/6NNX+KYMka9BO+GSj8S9jMpeNZQEDMYUEBgTFDKxkz56P/Pj8Szg8HW37LdATn61MArEpMSfOou7QPKl03btFDpzocysR7FVgnGLmMZOsw5zXVHdut3/s6cUYi5AYHL8RMmQEqFXaXN1YgvfRrYjrwv8BDGvk9GCwmleRDJT7JDLeHeBi/xRV2Pvzh86OIHsA7y81vTjbLmTVmkjE0IG8WWBcO/h5mO8aDpSOIL2JsuHtFgxlR6Tvqzwyq1CM4at2HRYGVdoTJzOVk4KnVRG+FuBCw8YzeZsZdO0Vty22U08Am4gmq2CCHpiF0cwGNu00QWzIl+99+Pn6Af0dOSg+ynrlFYj8wXdT/v5+wS0uygB1arBffI7nvcCesNQB5fbbaIyGCLirAJPUfXPoFrN10cLaRRAKW9P9dyqf3zWo/dc0Mx15CHsC9o22afEDKLWkRH/1LlAiGu5NqdC0zkDzhM8Ky/THv6iDHC8zTUQ6Z5kRUo/uaUYP+GBqD/qxFqV1zm3Lf0JJ3NzenNDGkPRKc2HD6BA5f0IXSvLdUqUqojM791i8TsiPYexCcSAqPoUzTCG/cA6BsNXNCSdyDv3rd5tf/VFH7B8uqgxSFhDBgfoZCgEQXlpoV3Y8wTNxk7NQiTa08sj5mZfr/1WFs5Bn0x4o1kAvj068yj2472uM45R+kS0uIvZymWe2F9OeL/hE39SrBj+5fa81pBb+7SldSfAHVT2zFdHhfiQgDq+VReqwAl3i5EQLiNwed6tvEpUBV6q5Kw/ogSdfJvfRrYjrwv8BDGvk9GCwmleRDJT7JDLeHeBi/xRV2Pvzh86OIHsA7y81vTjbLmTVmkjE0IG8WWBcO/h5mO8aDpSOIL2JsuHtFgxlR6Tvqzwyq1CM4at2HRYGVdoTJzOVk6QYBvOVvu9jFunFPzkvfVxukdEo1ONr2NTp6bL3JV6FB86OIHsA7y81vTjbLmTVmkjE0IG8WWBcO/h5mO8aDpSOIL2JsuHtFgxlR6Tvqzwyq1CM4at2HRYGVdoTJzOVk7tEwxXsTq9C4H/ER65G1e1LOfT1P5IWsixQ+BtfC63qQluAt6bSvC9tVLmuBC5Ce8FderPA/1FuP7+sSjvMlj8INFDCRQzQUOth3ZezgX6Qni0gjDdlv37/7DSwsdMJ0G8VdFXY+BW9NVK8LwNr6CEpOKQT53TFviIif6QP+U5Ur0BJvDhRi6vf5XPRW3Q5OYH8Kmc0hO2x92i9B0lCt3SzA5HLcm+hOKsS2zHH2pvVgZMJgRNqFISq+5F5x7RSQ8rIKgy6xXtEVap+3aZHFYkl2bVSiHMQN5nDxoGcjrYywYyR3f7oTVMu6l5VX21yBgDPwToYw3iyPhXdnsjAywbpmSWdlSBokLp7cUmthFhm1YWzkGfTHijWQC+PTrzKPbjva4zjlH6RLS4i9nKZZ7YX054v+ETf1KsGP7l9rzWkFv7tKV1J8AdVPbMV0eF+JB8T/d+7sh87PtRQDPzhk6btzBqmbvp2ZNK6sncXhQBGcsFHXZkUNuGT2kXiOidvSUafrxKI8EEy77ONcIuk+9KUzVGpR8DVsErUo1vMQaYzWmojsVBQsVzRiUynABVDYjw9r3VWSVmDh/LSCfgg2OjODlcO9KV7wI6c9irW+IJoIhKm+ymfq4bYMs/J+EjVyh00u6QfguAC49PrnTFWQ5wLuH45458YLCwTj9STNRe962l8Fw0CoY+j82v6eyECpY+MSg+ffxzGcRm3b04p/z+0fgSoY1Xi8et1A3BOBgfEqEBuXjdqOGl1VellP6Aiark7axQSlsjJ8sQfIdkKbT2SG41sYWzCUmwsww3CuA1PnekMgIdLUhKdzGIL1i/r5YkrZckpjNzDlGjDAw2gfO1Y2tyg5U5tYuDNzC5SZP9PMGtqQakOK2eJla6L7OnmC6hQaQs4ELjOI1OuYlWbg1uROCIweYJg1SD3CZmjNX7LGctDVjWYqZOWzIQ3eMxHWB94RyoONjrm0QCD9MaIhbxgCSTPktMxRyYuqXqGEYam41+Q5mZYwawYpspJ2st2It05BQdIz4aoNSTwpnk40kSD9cZesT5LepK34hVUUyerDREUQ6VjhONIPllwc1LwhypgG1HkaR7o2hhVWQTWIJmfhbSbyyWLCVWnmn/z70zHVwHLM9ZzUH5UWg1Y5MRjx+6Fdztb7cs5lYCXH0BeUO4P7sfqKqyFYpkbQkgcpKo6o/2Y5p5ysbzmWeGUB5wk06rEbYaPUrR4RAmr65IGrqyzXO+2FmjF7yv0e2SkR5P+PXWw+etbtvxztERZN3mCW9HCDVUhbzPqEyyL9Eq5/RzyFk+isgx3inCMo5atJhWOxAQ6AB8AyZ1/LLtEniGCHut5rN/7T3mbq5IYQM1c4Vr3JSzgOHJ25Q5yqhApS8ooseRXiKfUbt4hX9d2ZzalFAdexVOC7srPhMcRp9CqbPyGLibAOVRjQ6/vRZjlNEmmxUbElZ0bgEqYgWgR0GTCBR3pDICHS1ISncxiC9Yv6+WaTIMjsy0DmkX1v9DnHxpb6IaoRnRuSOylX64t7x5N62PjVATjjy4cTxmgonN5xZe1qL019GHcClTloYWvQym4G8+Mw0dOITsrYMtkBo7Lk5LLgINBNswaK+cVlgRKpqbT8UtFakEhWVfmVCt4pHwMGW5O7gs4JrCzt7XYK+41rYnO6McQFm36+wZUOcV7dp7UuG9HtIxF6F8vovisSx81bO8H4/Lmx9YEm0gH9ri3gzH1TB3bQPraFg//GAEqueJWEr4caCwLMnDYfEFLv5q5tiEDBYmJdbx7VGA/tC2i49RsskWoM1BBqH5A7iZKiwtBM3GTs1CJNrTyyPmZl+v/VYWzkGfTHijWQC+PTrzKPbjva4zjlH6RLS4i9nKZZ7YX054v+ETf1KsGP7l9rzWkFv7tKV1J8AdVPbMV0eF+JBQcjrXP+xPcWeBcNwnN0XfR3XvlxNOak9z8sSC5yotMnHYi70slj6pPydz3Tf+N6irLtjVHT1oixrNi79ajRv2K6skP3k3zy8UOO0HUf6vW4t6uwrucTiIUrcwAM72U+F+6jGACZC1MYxOlLl8zDfkvkHbVAGf0HiOrBQtZyANq0w7cmKxXEu/x5NH5gw5TKWeU0Biueu7vrr0tRURqGkB"), vbLf)
        Dim oneKey() As String

        For i = 0 To keyArr.Length - 1
            ' Blank entries are skipped, such as the empty one after a trailing line feed.
            If Not String.IsNullOrWhiteSpace(keyArr(i)) Then
                oneKey = Split(keyArr(i), "|")
                comDB.addKeyList(oneKey(0), oneKey(1))
            End If
        Next

        ' The process command line is appended to any text sCommand already holds, so the item
        ' lookups below see both.
        common.sCommand = common.sCommand & Command()
        ' The version is shown as Major.Minor.Build, e.g. 3.2.15; Format with an empty pattern
        ' gives the bare number.
        helpmsg.Text = "系統版本:" & Format(My.Application.Info.Version.Major, "") & "." & Format(My.Application.Info.Version.Minor, "") & "." & Format(My.Application.Info.Version.Build, "") & "  服務專線: (02)0000-0000"
        common.sCommandMark = 1
        common.setTimeTick(0)

        ' The time tick is reset just before this decode, as it is again before each uid/pwd
        ' decode in the config loop.
        comDB.setDB(1, 3, common.getQxeEncode(2, "~|416B8SUhs8wET+xNEz16wHPDhC363tf3oAsSVqec3YroZCyssQM85YqVh89J33Ym6R8nAviUA7udBUd4SdNXuE4krdBgaqevf4ZTLBaaAeZQZOqHkdIIRIxFbaHF1z8E+w43u"))

        ' An "rtn" item means this process was started by the update branch below, and rtn holds
        ' the original executable's path. The work copy then calls fileCopy2 from itself and from
        ' its statiscom.exe onto the originals, but only when the work copy's version is higher.
        If Len(common.getDecodeCmdItem("rtn", common.sCommand)) > 0 Then
            srcPgm = common.getDecodeCmdItem("rtn", common.sCommand)
            ' dstPath is the original executable's folder, used to find its sibling statiscom.exe.
            dstPath = common.getPath(srcPgm)
            If common.getFileVer(dstPgm) > common.getFileVer(srcPgm) Then
                comIO.fileCopy2(dstPgm, srcPgm)
            End If
            srcPgm = dstPath & "statiscom.exe"
            dstPgm = common.getWorkPath() & "garvavan\statiscom.exe"
            If common.getFileVer(dstPgm) > common.getFileVer(srcPgm) Then
                comIO.fileCopy2(dstPgm, srcPgm)
            End If
        Else
            ' With no rtn, an update runs only when the program is outside the work folder and
            ' nchk is missing or zero. It downloads both programs into the work folder. If the
            ' downloaded valsanor is newer, it starts that copy with rtn=[original path] and ends
            ' this process, so the new copy takes the branch above. Example: work copy at build 5
            ' and running copy at build 4 gives a relaunch.
            If srcPgm <> dstPgm AndAlso InStr(srcPgm, common.getWorkPath() & "garvavan\") = 0 AndAlso Val(common.getDecodeCmdItem("nchk", common.sCommand)) = 0 Then
                common.downLoadFile(common.getWorkPath() & "garvavan\", "statiscom")
                common.downLoadFile(common.getWorkPath() & "garvavan\", "valsanor")
                If common.getFileVer(dstPgm) > common.getFileVer(srcPgm) Then
                    common.apShell(dstPgm & "   rtn=[" & srcPgm & "] ")
                    End
                End If
            End If
        End If

        common.gPgmId = "login"
        common.getDecodeCmd()
        ' Removes every login*.wrk file; these are the per-user failed-attempt counters written by
        ' loginProc, so starting the form clears all pending lockouts.
        If Len(Dir(common.getWorkPath() & "login*.wrk")) > 0 Then
            Kill(common.getWorkPath() & "login*.wrk")
        End If
        ' A "def" command item replaces the default config file name in XmlDef.
        If Len(common.getCmdAssign("def")) > 0 Then
            XmlDef = common.getCmdAssign("def")
        End If

        On Error Resume Next

        common.sUserid = "$"
        ' The config and log file names are taken as relative to the current directory.
        XmlFile = CurDir() & "\" & XmlDef
        logFile = CurDir() & "\" & logFile
        ' The working config is the same name with ".xml" changed to "n.xml", e.g. valsanor.xml
        ' becomes valsanorn.xml. It is copied from the base file only when absent and is then
        ' always preferred, so the base file acts only as its starting template.
        xmlNewFile = common.getReplace(XmlFile, ".xml", "n.xml")
        If Len(Dir(xmlNewFile)) = 0 Then
            FileCopy(XmlFile, xmlNewFile)
        End If
        If Len(Dir(xmlNewFile)) > 0 Then
            XmlFile = xmlNewFile
        End If

        ' sDate is a Minguo-calendar number: subtracting 19110000 from yyyyMMdd takes 1911 from
        ' the year and keeps the month and day digits, giving a seven-digit value for current
        ' years. loginProc compares stored dates against it.
        common.sDate = CInt(CDbl(Format(Now, "yyyyMMdd")) - 19110000)
        gLogFile = common.getWorkPath() & "login.log"
        comDB.DBshowMsg = 1
        ' Slot 0 gets a fresh DataSet that holds only the parsed config tables.
        comDB.dbOpen(0) = 1
        comDB.DBSet(0) = New comDB.DBCls
        With comDB.DBSet(0)
            comDB.DBSet(0).DS = New DataSet
        End With

        With comDB.DBSet(0).DS
            ' If the file cannot be read, the DataSet stays empty, no dbconfig rows are added and
            ' sysList stays empty.
            .ReadXml(XmlFile)
            dtab = .Tables("dbconfig")
            For Each drow In dtab.Rows
                ' dbCnt is both the count and the next free index. Each dbList entry is added
                ' alongside its sysList item, so a sysList SelectedIndex also indexes dbList;
                ' readIssueMessage and loginProc rely on this.
                ReDim Preserve dbList(dbCnt)
                dbList(dbCnt) = New dblistCls
                With dbList(dbCnt)
                    .sysname = CStr(drow("sys"))
                    .mode = CInt(drow("mode"))
                    .con = CStr(drow("con"))
                    .subfile = CStr(drow("subfile"))
                    ' An empty subfile falls back to "garvavan".
                    If Len(.subfile) = 0 Then
                        .subfile = "garvavan"
                    End If
                    common.setTimeTick(0)
                    ' The uid and pwd columns are stored encoded. They are decoded here and put
                    ' into the $uid$ and $pwd$ placeholders of the connection string.
                    .uid = common.getQxeEncode(2, CStr(drow("uid")))
                    .pwd = common.getQxeEncode(2, CStr(drow("pwd")))
                    .con = common.getReplace(.con, "$uid$", .uid)
                    .con = common.getReplace(.con, "$pwd$", .pwd)
                    ' nforpwd and showmsg default to zero and are overwritten only when the
                    ' optional columns below hold values.
                    .nforpwd = 0
                    .showmsg = 0
                    ' Each optional column is checked with Columns.Contains and IsDBNull, so a
                    ' config file without it still loads and the field keeps its prior value.
                    If dtab.Columns.Contains("holiday") AndAlso Not IsDBNull(drow("holiday")) Then
                        .holiday = CInt(Val(drow("holiday")))
                    End If
                    If dtab.Columns.Contains("timef") AndAlso Not IsDBNull(drow("timef")) Then
                        .timef = CInt(Val(drow("timef")))
                    End If
                    If dtab.Columns.Contains("timet") AndAlso Not IsDBNull(drow("timet")) Then
                        .timet = CInt(Val(drow("timet")))
                    End If
                    If dtab.Columns.Contains("parm") AndAlso Not IsDBNull(drow("parm")) Then
                        .parm = CStr(drow("parm"))
                    End If
                    If dtab.Columns.Contains("fact") AndAlso Not IsDBNull(drow("fact")) Then
                        .fact = CInt(Val(drow("fact")))
                    End If
                    If dtab.Columns.Contains("minlen") AndAlso Not IsDBNull(drow("minlen")) Then
                        .minlen = CInt(Val(drow("minlen")))
                    End If
                    If dtab.Columns.Contains("nforpwd") AndAlso Not IsDBNull(drow("nforpwd")) Then
                        .nforpwd = CInt(Val(drow("nforpwd")))
                    End If
                    If dtab.Columns.Contains("showmsg") AndAlso Not IsDBNull(drow("showmsg")) Then
                        .showmsg = CInt(Val(drow("showmsg")))
                    End If
                    ' A minimum password length below 6 is raised to 6. loginProc sets gQxeMk to 2
                    ' when the entered password is shorter than this.
                    If .minlen < 6 Then
                        .minlen = 6
                    End If
                    ' A missing end time means 2400, so only timef limits the day. loginProc
                    ' compares the hour-minute value intimes/100 with timef..timet, e.g. timef 800
                    ' with no timet allows 800 through 2400.
                    If .timet = 0 Then
                        .timet = 2400
                    End If
                    sysList.Items.Add(.sysname)
                    dbCnt = dbCnt + 1
                End With
            Next

            If comDB.DBSet(0).DS.Tables.Contains("download") Then
                dtab = .Tables("download")
                ' downFile grows to index downCnt + row count, one more slot than the rows need;
                ' downCnt advances once per program id.
                ReDim Preserve downFile(downCnt + dtab.Rows.Count)
                For Each drow In dtab.Rows
                    downFile(downCnt) = Trim(CStr(drow("pgmid")))
                    downCnt = downCnt + 1
                Next
            End If

            If comDB.DBSet(0).DS.Tables.Contains("parm") Then
                dtab = .Tables("parm")
                For Each drow In dtab.Rows
                    ' A parm row with mode 1 hides and disables the forgot-password button; other
                    ' modes do nothing here.
                    Select Case Val(drow("mode"))
                        Case 1
                            cmdForget.Enabled = False
                            cmdForget.Visible = False
                    End Select
                Next
            End If

            sLine = comIO.readFileText(logFile)
            ' A U+FFFD replacement character in the text means the first read did not decode
            ' cleanly, so the log is read again with readFileTextBig.
            If InStr(sLine, "�", CompareMethod.Binary) > 0 Then
                sLine = comIO.readFileTextBig(logFile, "")
            End If
            ' The "sys" item names the last system used; when it is missing, a fixed system name
            ' is assumed.
            curSys = common.getDecodeCmdItem("sys", sLine)
            If Len(curSys) = 0 Then
                curSys = "統計資料庫系統"
            End If
            ' Index 0 is chosen first so that a name not in the list still selects the first
            ' system.
            sysList.SelectedIndex = 0
            For i = 0 To sysList.Items.Count - 1
                ' Option Compare Text makes this match ignore case.
                If curSys = sysList.Items(i) Then
                    sysList.SelectedIndex = i
                    Exit For
                End If
            Next
            setFact()
            ' History entries uid00 through uid100 become dropdown choices; Format(i, "00") gives
            ' two digits up to 99 and "100" for the last.
            For i = 0 To 100
                If Len(common.getDecodeCmdItem("uid" & Format(i, "00"), sLine)) > 0 Then
                    userid.Items.Add(common.getDecodeCmdItem("uid" & Format(i, "00"), sLine))
                End If
            Next
            ' The plain "uid" item restores the last user id into the box.
            userid.Text = common.getDecodeCmdItem("uid", sLine)
        End With

        setPanel(-1)
        procMark = 1
        ' The first tick comes after 2 seconds; readIssueMessage later sets the interval to 10
        ' minutes.
        Timer1.Interval = 2000
        Timer1.Enabled = True

        Dim tt As Long
        Randomize()
        ' After seeding, 0 to 29 Rnd values (Now.Ticks Mod 30) are discarded, so the random
        ' sequence used after this starts at a varying point.
        For tt = 1 To Now.Ticks Mod 30
            Rnd()
        Next
        genVerImg()
    End Sub

End Class
