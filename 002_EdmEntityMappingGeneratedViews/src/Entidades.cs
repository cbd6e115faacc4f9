/*
 * Plain classes for the entity types of the MileLioEntities model, with one public property per
 * mapped column and no behaviour of their own. The views in ViewsForBaseEntitySets copy each
 * property to a store column spelled with underscores, so IDDepositoPasillo is stored as
 * ID_Deposito_Pasillo. Renaming or retyping a property means those view texts, and the hashes that
 * guard them, have to change with it. The warehouse and address types share a block of audit,
 * spare-text and row-version columns, while the sales types carry only keys and a few values.
 */
using System;

namespace MileLio.Entities
{
    public class DepositoPasillo
    {
        public long IDDepositoPasillo { get; set; }
        public string Nombre { get; set; }
        public int Orden { get; set; }
        public long IDDeposito { get; set; }
        public bool Activo { get; set; }
        public string UsrCreacion { get; set; }
        public DateTime FechaCreacion { get; set; }
        public string UsrModificacion { get; set; }
        /// <summary>
        /// Nullable, unlike FechaCreacion, so this column may be empty while the creation date
        /// always holds a value.
        /// </summary>
        public DateTime? FechaModificacion { get; set; }
        public string Dato1 { get; set; }
        public string Dato2 { get; set; }
        public string Dato3 { get; set; }
        public string Dato4 { get; set; }
        public string Dato5 { get; set; }
        public string Dato6 { get; set; }
        /// <summary>
        /// Stored in the Row_Version column; the update view copies it unchanged, as it does every
        /// other column.
        /// </summary>
        public byte[] RowVersion { get; set; }
        public bool Borrado { get; set; }
    }

    public class DepositoUbicacion
    {
        public long IDDepositoUbicacion { get; set; }
        public long IDDeposito { get; set; }
        /// <summary>
        /// Stored in ID_Deposito_Pasillo rather than a column of its own name; IDEstanteria and
        /// IDEstante likewise go to ID_Deposito_Estanteria and ID_Deposito_Estante.
        /// </summary>
        public long IDPasillo { get; set; }
        public long IDEstanteria { get; set; }
        public long IDEstante { get; set; }
        public string CodigoBarras { get; set; }
        public string UsrCreacion { get; set; }
        public DateTime FechaCreacion { get; set; }
        public string UsrModificacion { get; set; }
        public DateTime? FechaModificacion { get; set; }
        public string Dato1 { get; set; }
        public string Dato2 { get; set; }
        public string Dato3 { get; set; }
        public string Dato4 { get; set; }
        public string Dato5 { get; set; }
        public string Dato6 { get; set; }
        public byte[] RowVersion { get; set; }
        public bool Borrado { get; set; }
    }

    public class Direccion
    {
        public long IDDireccion { get; set; }
        public string Apartamento { get; set; }
        public string Calle { get; set; }
        public string Ciudad { get; set; }
        public string CodigoPostal { get; set; }
        public string Estado { get; set; }
        public string Localidad { get; set; }
        public string Numero { get; set; }
        public string Pais { get; set; }
        public string UsrCreacion { get; set; }
        public DateTime FechaCreacion { get; set; }
        public string UsrModificacion { get; set; }
        public DateTime? FechaModificacion { get; set; }
        public string Dato1 { get; set; }
        public string Dato2 { get; set; }
        public string Dato3 { get; set; }
        public string Dato4 { get; set; }
        public string Dato5 { get; set; }
        public string Dato6 { get; set; }
        public byte[] RowVersion { get; set; }
        public bool Borrado { get; set; }
    }

    public class Sucursal
    {
        public long IDSucursal { get; set; }
    }

    public class TipoDocumento
    {
        public long IDTipoDocumento { get; set; }
        public bool EsDevolucion { get; set; }
    }

    public class Factura
    {
        public long IDFactura { get; set; }
        public long IDSucursal { get; set; }
        /// <summary>
        /// Nullable, so an invoice may have no currency; the Factura views pass a null straight
        /// through to ID_Moneda.
        /// </summary>
        public long? IDMoneda { get; set; }
        public long IDTipoDocumento { get; set; }
        public DateTime FechaDocumento { get; set; }
        public bool Suspendida { get; set; }
        public decimal? DescuentoTotalPorcentaje { get; set; }
        public TipoDocumento TipoDocumento { get; set; }
    }

    /// <summary>
    /// One line of an invoice: its SKU, quantity and line total, linked to its invoice by
    /// IDFactura.
    /// </summary>
    public class FacturaLinea
    {
        public long IDFacturaLinea { get; set; }
        public long IDFactura { get; set; }
        public long IDSKUEmpresa { get; set; }
        public decimal Cantidad { get; set; }
        public decimal TotalLinea { get; set; }
        public Factura Factura { get; set; }
    }
}
