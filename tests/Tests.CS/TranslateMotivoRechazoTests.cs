using System;
using System.Xml;
using Notificaciones;
using Xunit;

// 008 TranslateMotivoRechazo on the <rechazo> shapes the Windows service stores (database.md §9).
public class TranslateMotivoRechazoTests
{
    const string Ordinario = "<rechazo><enc><ord_nro>77</ord_nro><cod_rechazo>21</cod_rechazo><mot_rechazo>Canal sin cupo</mot_rechazo></enc>"
        + "<detalles><detid>4</detid><cod_rechazo>20</cod_rechazo><mot_rechazo>No exhibido</mot_rechazo></detalles>"
        + "<detalles><detid>9</detid><cod_rechazo>20</cod_rechazo><mot_rechazo>Otro</mot_rechazo></detalles></rechazo>";

    [Theory]
    [InlineData(Ordinario, "Canal sin cupo")]
    [InlineData("<rechazo><detalles><cod_rechazo>21</cod_rechazo><mot_rechazo>Sin programa</mot_rechazo></detalles></rechazo>", "Sin programa")]
    [InlineData("<rechazo><enc><ord_nro>77</ord_nro><cod_rechazo>25</cod_rechazo><mot_rechazo>Unable to connect</mot_rechazo></enc></rechazo>", "Unable to connect")]
    [InlineData("<rechazo><Tema><tma_id>3</tma_id><cod_rechazo>2</cod_rechazo><mot_rechazo><![CDATA[Duración & calidad]]></mot_rechazo></Tema></rechazo>", "Duración & calidad")]
    public void GetMotivoRechazoDaElPrimerMotivo(string motivo, string esperado)
    {
        Assert.Equal(esperado, TranslateMotivoRechazo.GetMotivoRechazo(motivo));
    }

    [Fact]
    public void GetMotivoRechazoSinMotivoLanza()
    {
        // The feeds catch this and show an empty description.
        Assert.ThrowsAny<NullReferenceException>(() => TranslateMotivoRechazo.GetMotivoRechazo("<rechazo></rechazo>"));
        Assert.ThrowsAny<NullReferenceException>(() => TranslateMotivoRechazo.GetMotivoRechazo("<MENSAJE><error><cod_error>-2</cod_error></error></MENSAJE>"));
        Assert.ThrowsAny<XmlException>(() => TranslateMotivoRechazo.GetMotivoRechazo("motivo de radio en texto plano"));
    }

    [Theory]
    [InlineData(Ordinario, "4,9")]
    [InlineData("<rechazo><detalles><cod_rechazo>21</cod_rechazo><mot_rechazo>x</mot_rechazo></detalles></rechazo>", "")]
    [InlineData("<rechazo></rechazo>", "")]
    [InlineData("<rechazo><detalles><x><detid>5</detid></x><detid>6</detid></detalles></rechazo>", "6")]
    public void GetDetOrdIdFromMotivoRechazo(string motivo, string esperado)
    {
        Assert.Equal(esperado, TranslateMotivoRechazo.GetDetOrdIdFromMotivoRechazo(motivo));
    }

    [Fact]
    public void GetDetOrdIdSinRechazoLanza()
    {
        Assert.ThrowsAny<NullReferenceException>(() => TranslateMotivoRechazo.GetDetOrdIdFromMotivoRechazo("<MENSAJE/>"));
    }
}
