/*
 * Supplies Entity Framework with the mapping views of the MileLioEntities model as Entity SQL
 * text, so EF does not have to build them from the mapping when the context first runs. The
 * assembly attribute points EF at the container class. EF then reads ViewCount and calls GetViewAt
 * for each index from 0 up, and each GetView method returns one pair: an extent name and the query
 * that fills that extent. Two kinds of view appear. Update views are keyed by a
 * MileLioModelStoreContainer table and build store rows from a conceptual set. Query views are
 * keyed by a MileLioEntities set and build entities from a store table.
 */
[assembly: System.Data.Mapping.EntityViewGeneration(typeof(Edm_EntityMappingGeneratedViews.ViewsForBaseEntitySets56CBC0974218FD99D13FD6E1E8B9CF177BC8D86CC8BBFF96DA9B63B7875223E5))]

namespace Edm_EntityMappingGeneratedViews
{
    /// <summary>
    /// The rest of the pre-generated view container of MileLioEntities: its names and hashes, and
    /// the query and update views of the sets beside the three given ones. EF checks both hashes
    /// against the mapping it runs on, on Effort, before it takes these views.
    /// </summary>
    public sealed partial class ViewsForBaseEntitySets56CBC0974218FD99D13FD6E1E8B9CF177BC8D86CC8BBFF96DA9B63B7875223E5
    {
        /// <summary>
        /// Sets only metadata here. The view texts are built on demand by GetViewAt, and each call
        /// returns a new pair.
        /// </summary>
        public ViewsForBaseEntitySets56CBC0974218FD99D13FD6E1E8B9CF177BC8D86CC8BBFF96DA9B63B7875223E5()
        {
            // Matches the name MileLioEntities passes to its ObjectContext base and the conceptual
            // prefix of the query-view keys below.
            this.EdmEntityContainerName = "MileLioEntities";
            // Names the store container whose tables appear as the MileLioModelStoreContainer keys
            // of the update views.
            this.StoreEntityContainerName = "MileLioModelStoreContainer";
            // Covers the model and mapping. A change to either changes this value, and EF then
            // refuses these views until the hash and views match again.
            this.HashOverMappingClosure = "db01c7d81db36c4b0059651aed6ee8e93f84b574328b8412ae9b4addeab9c4c3";
            // A hash over the view texts, so editing any query string below by hand makes it stop
            // matching.
            this.HashOverAllExtentViews = "a897f89d04037669c0d7ca4fd1b91c91671781fc4c847ae27c4b96674394709c";
            // Must equal the number of cases in GetViewAt, because EF asks for indexes 0 to 13 and
            // an index without a case throws.
            this.ViewCount = 14;
        }

        /// <summary>
        /// Maps an index to one view method. The view methods are numbered 264 to 277 in the same
        /// order as the indexes, so index 3 gives GetView267 and index 13 gives GetView277.
        /// </summary>
        protected override System.Collections.Generic.KeyValuePair<string, string> GetViewAt(int index)
        {
            switch (index)
            {
                case 0: return GetView264();
                case 1: return GetView265();
                case 2: return GetView266();
                case 3: return GetView267();
                case 4: return GetView268();
                case 5: return GetView269();
                case 6: return GetView270();
                case 7: return GetView271();
                case 8: return GetView272();
                case 9: return GetView273();
                case 10: return GetView274();
                case 11: return GetView275();
                case 12: return GetView276();
                case 13: return GetView277();
            }
            // Reached for any index outside 0 to 13, for example if ViewCount were raised without
            // adding a case.
            throw new System.IndexOutOfRangeException();
        }

        /// <summary>
        /// Update view for the Deposito_Pasillo table. The inner select reads each
        /// DepositoPasilloSet entity and renames every property to its underscored column. The
        /// outer select constructs the store row from those aliases. The constant _from0 is
        /// selected in the inner query, but the constructor never reads it. Entity SQL constructor
        /// arguments follow the store type's property order, so adding a column means changing both
        /// lists in step.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView267()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioModelStoreContainer.Deposito_Pasillo", "\r\n" +
"    SELECT VALUE -- Constructing Deposito_Pasillo\r\n" +
"        [MileLioModel.Store.Deposito_Pasillo](T1.[Deposito_Pasillo.ID_Deposito_Pasillo], T1.[Deposit" +
"o_Pasillo.Nombre], T1.[Deposito_Pasillo.Orden], T1.[Deposito_Pasillo.ID_Deposito], T1.[Deposito_Pasi" +
"llo.Activo], T1.[Deposito_Pasillo.Usr_Creacion], T1.[Deposito_Pasillo.Fecha_Creacion], T1.[Deposito_" +
"Pasillo.Usr_Modificacion], T1.[Deposito_Pasillo.Fecha_Modificacion], T1.[Deposito_Pasillo.Dato1], T1" +
".[Deposito_Pasillo.Dato2], T1.[Deposito_Pasillo.Dato3], T1.[Deposito_Pasillo.Dato4], T1.[Deposito_Pa" +
"sillo.Dato5], T1.[Deposito_Pasillo.Dato6], T1.[Deposito_Pasillo.Row_Version], T1.[Deposito_Pasillo.B" +
"orrado])\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.IDDepositoPasillo AS [Deposito_Pasillo.ID_Deposito_Pasillo], \r\n" +
"            T.Nombre AS [Deposito_Pasillo.Nombre], \r\n" +
"            T.Orden AS [Deposito_Pasillo.Orden], \r\n" +
"            T.IDDeposito AS [Deposito_Pasillo.ID_Deposito], \r\n" +
"            T.Activo AS [Deposito_Pasillo.Activo], \r\n" +
"            T.UsrCreacion AS [Deposito_Pasillo.Usr_Creacion], \r\n" +
"            T.FechaCreacion AS [Deposito_Pasillo.Fecha_Creacion], \r\n" +
"            T.UsrModificacion AS [Deposito_Pasillo.Usr_Modificacion], \r\n" +
"            T.FechaModificacion AS [Deposito_Pasillo.Fecha_Modificacion], \r\n" +
"            T.Dato1 AS [Deposito_Pasillo.Dato1], \r\n" +
"            T.Dato2 AS [Deposito_Pasillo.Dato2], \r\n" +
"            T.Dato3 AS [Deposito_Pasillo.Dato3], \r\n" +
"            T.Dato4 AS [Deposito_Pasillo.Dato4], \r\n" +
"            T.Dato5 AS [Deposito_Pasillo.Dato5], \r\n" +
"            T.Dato6 AS [Deposito_Pasillo.Dato6], \r\n" +
"            T.RowVersion AS [Deposito_Pasillo.Row_Version], \r\n" +
"            T.Borrado AS [Deposito_Pasillo.Borrado], \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioEntities.DepositoPasilloSet AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Update view for Deposito_Ubicacion. Three keys change name on the way: IDPasillo becomes
        /// ID_Deposito_Pasillo, IDEstanteria becomes ID_Deposito_Estanteria, and IDEstante becomes
        /// ID_Deposito_Estante. The entity and the table therefore name these keys differently, and
        /// a search by one name will not find the other.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView268()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioModelStoreContainer.Deposito_Ubicacion", "\r\n" +
"    SELECT VALUE -- Constructing Deposito_Ubicacion\r\n" +
"        [MileLioModel.Store.Deposito_Ubicacion](T1.[Deposito_Ubicacion.ID_Deposito_Ubicacion], T1.[D" +
"eposito_Ubicacion.ID_Deposito], T1.[Deposito_Ubicacion.ID_Deposito_Pasillo], T1.[Deposito_Ubicacion." +
"ID_Deposito_Estanteria], T1.[Deposito_Ubicacion.ID_Deposito_Estante], T1.[Deposito_Ubicacion.Codigo_" +
"Barras], T1.[Deposito_Ubicacion.Usr_Creacion], T1.[Deposito_Ubicacion.Fecha_Creacion], T1.[Deposito_" +
"Ubicacion.Usr_Modificacion], T1.[Deposito_Ubicacion.Fecha_Modificacion], T1.[Deposito_Ubicacion.Dato" +
"1], T1.[Deposito_Ubicacion.Dato2], T1.[Deposito_Ubicacion.Dato3], T1.[Deposito_Ubicacion.Dato4], T1." +
"[Deposito_Ubicacion.Dato5], T1.[Deposito_Ubicacion.Dato6], T1.[Deposito_Ubicacion.Row_Version], T1.[" +
"Deposito_Ubicacion.Borrado])\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.IDDepositoUbicacion AS [Deposito_Ubicacion.ID_Deposito_Ubicacion], \r\n" +
"            T.IDDeposito AS [Deposito_Ubicacion.ID_Deposito], \r\n" +
"            T.IDPasillo AS [Deposito_Ubicacion.ID_Deposito_Pasillo], \r\n" +
"            T.IDEstanteria AS [Deposito_Ubicacion.ID_Deposito_Estanteria], \r\n" +
"            T.IDEstante AS [Deposito_Ubicacion.ID_Deposito_Estante], \r\n" +
"            T.CodigoBarras AS [Deposito_Ubicacion.Codigo_Barras], \r\n" +
"            T.UsrCreacion AS [Deposito_Ubicacion.Usr_Creacion], \r\n" +
"            T.FechaCreacion AS [Deposito_Ubicacion.Fecha_Creacion], \r\n" +
"            T.UsrModificacion AS [Deposito_Ubicacion.Usr_Modificacion], \r\n" +
"            T.FechaModificacion AS [Deposito_Ubicacion.Fecha_Modificacion], \r\n" +
"            T.Dato1 AS [Deposito_Ubicacion.Dato1], \r\n" +
"            T.Dato2 AS [Deposito_Ubicacion.Dato2], \r\n" +
"            T.Dato3 AS [Deposito_Ubicacion.Dato3], \r\n" +
"            T.Dato4 AS [Deposito_Ubicacion.Dato4], \r\n" +
"            T.Dato5 AS [Deposito_Ubicacion.Dato5], \r\n" +
"            T.Dato6 AS [Deposito_Ubicacion.Dato6], \r\n" +
"            T.RowVersion AS [Deposito_Ubicacion.Row_Version], \r\n" +
"            T.Borrado AS [Deposito_Ubicacion.Borrado], \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioEntities.DepositoUbicacionSet AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Update view for Direccion. Some aliases are bare, such as Direccion_Calle, and some are
        /// bracketed, such as [Direccion.Codigo_Postal]. Entity SQL needs the brackets only because
        /// those aliases contain a dot, so any new alias with a dot must be bracketed too.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView269()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioModelStoreContainer.Direccion", "\r\n" +
"    SELECT VALUE -- Constructing Direccion\r\n" +
"        [MileLioModel.Store.Direccion](T1.[Direccion.ID_Direccion], T1.Direccion_Apartamento, T1.Dir" +
"eccion_Calle, T1.Direccion_Ciudad, T1.[Direccion.Codigo_Postal], T1.Direccion_Estado, T1.Direccion_L" +
"ocalidad, T1.Direccion_Numero, T1.Direccion_Pais, T1.[Direccion.Usr_Creacion], T1.[Direccion.Fecha_C" +
"reacion], T1.[Direccion.Usr_Modificacion], T1.[Direccion.Fecha_Modificacion], T1.Direccion_Dato1, T1" +
".Direccion_Dato2, T1.Direccion_Dato3, T1.Direccion_Dato4, T1.Direccion_Dato5, T1.Direccion_Dato6, T1" +
".[Direccion.Row_Version], T1.Direccion_Borrado)\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.IDDireccion AS [Direccion.ID_Direccion], \r\n" +
"            T.Apartamento AS Direccion_Apartamento, \r\n" +
"            T.Calle AS Direccion_Calle, \r\n" +
"            T.Ciudad AS Direccion_Ciudad, \r\n" +
"            T.CodigoPostal AS [Direccion.Codigo_Postal], \r\n" +
"            T.Estado AS Direccion_Estado, \r\n" +
"            T.Localidad AS Direccion_Localidad, \r\n" +
"            T.Numero AS Direccion_Numero, \r\n" +
"            T.Pais AS Direccion_Pais, \r\n" +
"            T.UsrCreacion AS [Direccion.Usr_Creacion], \r\n" +
"            T.FechaCreacion AS [Direccion.Fecha_Creacion], \r\n" +
"            T.UsrModificacion AS [Direccion.Usr_Modificacion], \r\n" +
"            T.FechaModificacion AS [Direccion.Fecha_Modificacion], \r\n" +
"            T.Dato1 AS Direccion_Dato1, \r\n" +
"            T.Dato2 AS Direccion_Dato2, \r\n" +
"            T.Dato3 AS Direccion_Dato3, \r\n" +
"            T.Dato4 AS Direccion_Dato4, \r\n" +
"            T.Dato5 AS Direccion_Dato5, \r\n" +
"            T.Dato6 AS Direccion_Dato6, \r\n" +
"            T.RowVersion AS [Direccion.Row_Version], \r\n" +
"            T.Borrado AS Direccion_Borrado, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioEntities.DireccionSet AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Update view for the Sucursal table, which maps only the key: IDSucursal becomes
        /// ID_Sucursal.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView270()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioModelStoreContainer.Sucursal", "\r\n" +
"    SELECT VALUE -- Constructing Sucursal\r\n" +
"        [MileLioModel.Store.Sucursal](T1.[Sucursal.ID_Sucursal])\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.IDSucursal AS [Sucursal.ID_Sucursal], \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioEntities.SucursalSet AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Query view, the reverse of the one before: each Sucursal store row becomes an entity of
        /// SucursalSet, the set MileLioEntities opens under this name.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView271()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioEntities.SucursalSet", "\r\n" +
"    SELECT VALUE -- Constructing SucursalSet\r\n" +
"        [MileLioModel.Sucursal](T1.Sucursal_IDSucursal)\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.ID_Sucursal AS Sucursal_IDSucursal, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioModelStoreContainer.Sucursal AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Update view for Tipo_Documento, carrying the key and the EsDevolucion flag into
        /// Es_Devolucion.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView272()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioModelStoreContainer.Tipo_Documento", "\r\n" +
"    SELECT VALUE -- Constructing Tipo_Documento\r\n" +
"        [MileLioModel.Store.Tipo_Documento](T1.[Tipo_Documento.ID_Tipo_Documento], T1.[Tipo_Document" +
"o.Es_Devolucion])\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.IDTipoDocumento AS [Tipo_Documento.ID_Tipo_Documento], \r\n" +
"            T.EsDevolucion AS [Tipo_Documento.Es_Devolucion], \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioEntities.TipoDocumentoSet AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Update view for Factura. IDMoneda and DescuentoTotalPorcentaje are nullable in the
        /// entity and pass through unchanged, so a null stays null in ID_Moneda and
        /// Descuento_Total_Porcentaje. The TipoDocumento navigation property has no column here;
        /// only its key IDTipoDocumento is written.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView273()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioModelStoreContainer.Factura", "\r\n" +
"    SELECT VALUE -- Constructing Factura\r\n" +
"        [MileLioModel.Store.Factura](T1.[Factura.ID_Factura], T1.[Factura.ID_Sucursal], T1.[Factura." +
"ID_Moneda], T1.[Factura.ID_Tipo_Documento], T1.[Factura.Fecha_Documento], T1.Factura_Suspendida, T1." +
"[Factura.Descuento_Total_Porcentaje])\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.IDFactura AS [Factura.ID_Factura], \r\n" +
"            T.IDSucursal AS [Factura.ID_Sucursal], \r\n" +
"            T.IDMoneda AS [Factura.ID_Moneda], \r\n" +
"            T.IDTipoDocumento AS [Factura.ID_Tipo_Documento], \r\n" +
"            T.FechaDocumento AS [Factura.Fecha_Documento], \r\n" +
"            T.Suspendida AS Factura_Suspendida, \r\n" +
"            T.DescuentoTotalPorcentaje AS [Factura.Descuento_Total_Porcentaje], \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioEntities.FacturaSet AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Update view for Factura_Linea. It writes the line key, invoice key, SKU key, Cantidad
        /// and Total_Linea, the same five columns the FacturaLineaSet query view reads back.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView274()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioModelStoreContainer.Factura_Linea", "\r\n" +
"    SELECT VALUE -- Constructing Factura_Linea\r\n" +
"        [MileLioModel.Store.Factura_Linea](T1.[Factura_Linea.ID_Factura_Linea], T1.[Factura_Linea.ID" +
"_Factura], T1.[Factura_Linea.ID_SKU_Empresa], T1.[Factura_Linea.Cantidad], T1.[Factura_Linea.Total_L" +
"inea])\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.IDFacturaLinea AS [Factura_Linea.ID_Factura_Linea], \r\n" +
"            T.IDFactura AS [Factura_Linea.ID_Factura], \r\n" +
"            T.IDSKUEmpresa AS [Factura_Linea.ID_SKU_Empresa], \r\n" +
"            T.Cantidad AS [Factura_Linea.Cantidad], \r\n" +
"            T.TotalLinea AS [Factura_Linea.Total_Linea], \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioEntities.FacturaLineaSet AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Query view for TipoDocumentoSet. It builds each entity from the Tipo_Documento table,
        /// turning the two column names back into property names.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView275()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioEntities.TipoDocumentoSet", "\r\n" +
"    SELECT VALUE -- Constructing TipoDocumentoSet\r\n" +
"        [MileLioModel.TipoDocumento](T1.TipoDocumento_IDTipoDocumento, T1.TipoDocumento_EsDevolucion" +
")\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.ID_Tipo_Documento AS TipoDocumento_IDTipoDocumento, \r\n" +
"            T.Es_Devolucion AS TipoDocumento_EsDevolucion, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioModelStoreContainer.Tipo_Documento AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Query view for FacturaSet. Its seven columns are those of the Factura update view read
        /// in the opposite direction, so a column added to one must be added to the other.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView276()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioEntities.FacturaSet", "\r\n" +
"    SELECT VALUE -- Constructing FacturaSet\r\n" +
"        [MileLioModel.Factura](T1.Factura_IDFactura, T1.Factura_IDSucursal, T1.Factura_IDMoneda, T1." +
"Factura_IDTipoDocumento, T1.Factura_FechaDocumento, T1.Factura_Suspendida, T1.Factura_DescuentoTotal" +
"Porcentaje)\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.ID_Factura AS Factura_IDFactura, \r\n" +
"            T.ID_Sucursal AS Factura_IDSucursal, \r\n" +
"            T.ID_Moneda AS Factura_IDMoneda, \r\n" +
"            T.ID_Tipo_Documento AS Factura_IDTipoDocumento, \r\n" +
"            T.Fecha_Documento AS Factura_FechaDocumento, \r\n" +
"            T.Suspendida AS Factura_Suspendida, \r\n" +
"            T.Descuento_Total_Porcentaje AS Factura_DescuentoTotalPorcentaje, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioModelStoreContainer.Factura AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Query view for FacturaLineaSet, the set MileLioEntities exposes as EmptyFacturaLineaSet;
        /// any query on that set runs over the Factura_Linea table through this text.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView277()
        {
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioEntities.FacturaLineaSet", "\r\n" +
"    SELECT VALUE -- Constructing FacturaLineaSet\r\n" +
"        [MileLioModel.FacturaLinea](T1.FacturaLinea_IDFacturaLinea, T1.FacturaLinea_IDFactura, T1.Fa" +
"cturaLinea_IDSKUEmpresa, T1.FacturaLinea_Cantidad, T1.FacturaLinea_TotalLinea)\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.ID_Factura_Linea AS FacturaLinea_IDFacturaLinea, \r\n" +
"            T.ID_Factura AS FacturaLinea_IDFactura, \r\n" +
"            T.ID_SKU_Empresa AS FacturaLinea_IDSKUEmpresa, \r\n" +
"            T.Cantidad AS FacturaLinea_Cantidad, \r\n" +
"            T.Total_Linea AS FacturaLinea_TotalLinea, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioModelStoreContainer.Factura_Linea AS T\r\n" +
"    ) AS T1");
        }
    }
}
