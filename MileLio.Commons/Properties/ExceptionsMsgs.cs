namespace MileLio.Commons.Properties
{
    /// <summary>
    /// Texts of the exceptions the business layer raises.
    /// </summary>
    public static class ExceptionsMsgs
    {
        public static string RangoFechas_Invalido
        {
            get { return "La fecha desde no puede ser posterior a la fecha hasta."; }
        }
    }
}
