''' <summary>
''' Start of the converter: Valvato.Vistable.Models.CustomVisioAssetConverter.exe -source &lt;dir&gt; -output &lt;dir&gt;.
''' The exit code is the converter's (0 done, 1 failed); an exception that ends the run is written to the error log.
''' </summary>
Module Program

    Sub Main()
        Try
            Call New CustomVisioAssetConverter().Run()
        Catch ex As Exception
            Valvato.Core.ExceptionHandling.ExceptionHandler.GetInstance.LogException(ex)
        End Try
    End Sub

End Module
