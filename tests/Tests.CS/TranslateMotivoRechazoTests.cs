/*
 * Checks TranslateMotivoRechazo's static parsers on XML strings: GetMotivoRechazo yields the enc
 * motive, GetDetOrdIdFromMotivoRechazo the comma-joined detid values.
 */
using System;
using System.Xml;
using Notificaciones;
using Xunit;

// 008 TranslateMotivoRechazo on the <rechazo> shapes the Windows service stores (database.md §9).
public class TranslateMotivoRechazoTests
{
    /// <summary>
    /// The enc motive is "Canal sin cupo"; the two detalles with detid 4 and 9 give "4,9".
    /// </summary>
    const string Ordinario = "<rechazo><enc><ord_nro>77</ord_nro><cod_rechazo>21</cod_rechazo><mot_rechazo>Canal sin cupo</mot_rechazo></enc>"
        + "<detalles><detid>4</detid><cod_rechazo>20</cod_rechazo><mot_rechazo>No exhibido</mot_rechazo></detalles>"
        + "<detalles><detid>9</detid><cod_rechazo>20</cod_rechazo><mot_rechazo>Otro</mot_rechazo></detalles></rechazo>";

    [Fact]
    public void GetMotivoRechazoDaElPrimerMotivo()
    {
        Assert.Equal("Canal sin cupo", TranslateMotivoRechazo.GetMotivoRechazo(Ordinario));
    }

    [Fact]
    public void GetMotivoRechazoSinMotivoLanza()
    {
        // The feeds catch this and show an empty description.
        Assert.ThrowsAny<NullReferenceException>(() => TranslateMotivoRechazo.GetMotivoRechazo("<rechazo></rechazo>"));
        // Plain text is not XML, so parsing throws.
        Assert.ThrowsAny<XmlException>(() => TranslateMotivoRechazo.GetMotivoRechazo("motivo de radio en texto plano"));
    }

    [Theory]
    [InlineData(Ordinario, "4,9")]
    [InlineData("<rechazo><detalles><cod_rechazo>21</cod_rechazo><mot_rechazo>x</mot_rechazo></detalles></rechazo>", "")]
    [InlineData("<rechazo></rechazo>", "")]
    public void GetDetOrdIdFromMotivoRechazo(string motivo, string esperado)
    {
        Assert.Equal(esperado, TranslateMotivoRechazo.GetDetOrdIdFromMotivoRechazo(motivo));
    }

    [Fact]
    public void GetDetOrdIdSinRechazoLanza()
    {
        // Unlike an empty <rechazo>, which yields "", another root element throws.
        Assert.ThrowsAny<NullReferenceException>(() => TranslateMotivoRechazo.GetDetOrdIdFromMotivoRechazo("<MENSAJE/>"));
    }
}
