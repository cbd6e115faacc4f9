/*
 * Supplies Entity Framework with pregenerated query views that turn rows of three store tables
 * into entities of the conceptual model, through the EntityViewContainer base class. Each GetView
 * method returns a pair whose key names an entity set in the MileLioEntities container and whose
 * value is an Entity SQL query over the matching table in MileLioModelStoreContainer. In every
 * query the inner SELECT renames each store column to an alias prefixed with the entity name, and
 * the outer SELECT VALUE passes those aliases in order to the entity type constructor. The methods
 * share no state and can be called in any order; each builds a fresh pair from constant text.
 */
namespace Edm_EntityMappingGeneratedViews
{
    using System.Collections.Generic;
    using System.Data.Mapping;
    
    public sealed partial class ViewsForBaseEntitySets56CBC0974218FD99D13FD6E1E8B9CF177BC8D86CC8BBFF96DA9B63B7875223E5 : EntityViewContainer
    {
        /// <summary>
        /// The argument order inside the [MileLioModel.DepositoPasillo](...) constructor must
        /// match the property order of the DepositoPasillo entity type exactly, because Entity SQL
        /// binds these arguments by position, not by name. Adding, removing or reordering a
        /// property in the model without regenerating this string puts values into the wrong
        /// properties or fails view validation.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView264()
        {
            // The key ties this query to the DepositoPasilloSet entity set, so it must match that
            // set's name in the container. Every piece of the value is a string literal, so the
            // compiler joins them into one constant. The query has no WHERE clause, so every row
            // of Deposito_Pasillo becomes an entity whatever its Activo or Borrado columns hold;
            // 17 columns feed 17 constructor arguments.
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioEntities.DepositoPasilloSet", "\r\n" +
"    SELECT VALUE -- Constructing DepositoPasilloSet\r\n" +
"        [MileLioModel.DepositoPasillo](T1.DepositoPasillo_IDDepositoPasillo, T1.DepositoPasillo_Nombr" +
"e, T1.DepositoPasillo_Orden, T1.DepositoPasillo_IDDeposito, T1.DepositoPasillo_Activo, T1.DepositoPas" +
"illo_UsrCreacion, T1.DepositoPasillo_FechaCreacion, T1.DepositoPasillo_UsrModificacion, T1.DepositoPas" +
"illo_FechaModificacion, T1.DepositoPasillo_Dato1, T1.DepositoPasillo_Dato2, T1.DepositoPasillo_Dato3," +
" T1.DepositoPasillo_Dato4, T1.DepositoPasillo_Dato5, T1.DepositoPasillo_Dato6, T1.DepositoPasillo_RowV" +
"ersion, T1.DepositoPasillo_Borrado)\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.ID_Deposito_Pasillo AS DepositoPasillo_IDDepositoPasillo, \r\n" +
"            T.Nombre AS DepositoPasillo_Nombre, \r\n" +
"            T.Orden AS DepositoPasillo_Orden, \r\n" +
"            T.ID_Deposito AS DepositoPasillo_IDDeposito, \r\n" +
"            T.Activo AS DepositoPasillo_Activo, \r\n" +
"            T.Usr_Creacion AS DepositoPasillo_UsrCreacion, \r\n" +
"            T.Fecha_Creacion AS DepositoPasillo_FechaCreacion, \r\n" +
"            T.Usr_Modificacion AS DepositoPasillo_UsrModificacion, \r\n" +
"            T.Fecha_Modificacion AS DepositoPasillo_FechaModificacion, \r\n" +
"            T.Dato1 AS DepositoPasillo_Dato1, \r\n" +
"            T.Dato2 AS DepositoPasillo_Dato2, \r\n" +
"            T.Dato3 AS DepositoPasillo_Dato3, \r\n" +
"            T.Dato4 AS DepositoPasillo_Dato4, \r\n" +
"            T.Dato5 AS DepositoPasillo_Dato5, \r\n" +
"            T.Dato6 AS DepositoPasillo_Dato6, \r\n" +
"            T.Row_Version AS DepositoPasillo_RowVersion, \r\n" +
"            T.Borrado AS DepositoPasillo_Borrado, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioModelStoreContainer.Deposito_Pasillo AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Builds the view for DepositoUbicacionSet; the positional binding rule described for
        /// GetView264 applies here too, with 18 arguments that must follow the DepositoUbicacion
        /// property order.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView265()
        {
            // Aliases come from the mapping and not from a fixed naming rule: the store column
            // ID_Deposito_Pasillo becomes DepositoUbicacion_IDPasillo, while ID_Deposito_Ubicacion
            // becomes DepositoUbicacion_IDDepositoUbicacion. Renaming a store column means
            // changing only the left side of its AS clause, while renaming an entity property
            // means changing both the alias and the matching constructor argument. As in the other
            // views, no row of Deposito_Ubicacion is filtered out.
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioEntities.DepositoUbicacionSet", "\r\n" +
"    SELECT VALUE -- Constructing DepositoUbicacionSet\r\n" +
"        [MileLioModel.DepositoUbicacion](T1.DepositoUbicacion_IDDepositoUbicacion, T1.DepositoUbicacion_ID" +
"Deposito, T1.DepositoUbicacion_IDPasillo, T1.DepositoUbicacion_IDEstanteria, T1.DepositoUbicacion_IDEs" +
"tante, T1.DepositoUbicacion_CodigoBarras, T1.DepositoUbicacion_UsrCreacion, T1.DepositoUbicacion_Fecha" +
"Creacion, T1.DepositoUbicacion_UsrModificacion, T1.DepositoUbicacion_FechaModificacion, T1.DepositoUbi" +
"cacion_Dato1, T1.DepositoUbicacion_Dato2, T1.DepositoUbicacion_Dato3, T1.DepositoUbicacion_Dato4, T1.D" +
"epositoUbicacion_Dato5, T1.DepositoUbicacion_Dato6, T1.DepositoUbicacion_RowVersion, T1.DepositoUbicac" +
"ion_Borrado)\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.ID_Deposito_Ubicacion AS DepositoUbicacion_IDDepositoUbicacion, \r\n" +
"            T.ID_Deposito AS DepositoUbicacion_IDDeposito, \r\n" +
"            T.ID_Deposito_Pasillo AS DepositoUbicacion_IDPasillo, \r\n" +
"            T.ID_Deposito_Estanteria AS DepositoUbicacion_IDEstanteria, \r\n" +
"            T.ID_Deposito_Estante AS DepositoUbicacion_IDEstante, \r\n" +
"            T.Codigo_Barras AS DepositoUbicacion_CodigoBarras, \r\n" +
"            T.Usr_Creacion AS DepositoUbicacion_UsrCreacion, \r\n" +
"            T.Fecha_Creacion AS DepositoUbicacion_FechaCreacion, \r\n" +
"            T.Usr_Modificacion AS DepositoUbicacion_UsrModificacion, \r\n" +
"            T.Fecha_Modificacion AS DepositoUbicacion_FechaModificacion, \r\n" +
"            T.Dato1 AS DepositoUbicacion_Dato1, \r\n" +
"            T.Dato2 AS DepositoUbicacion_Dato2, \r\n" +
"            T.Dato3 AS DepositoUbicacion_Dato3, \r\n" +
"            T.Dato4 AS DepositoUbicacion_Dato4, \r\n" +
"            T.Dato5 AS DepositoUbicacion_Dato5, \r\n" +
"            T.Dato6 AS DepositoUbicacion_Dato6, \r\n" +
"            T.Row_Version AS DepositoUbicacion_RowVersion, \r\n" +
"            T.Borrado AS DepositoUbicacion_Borrado, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioModelStoreContainer.Deposito_Ubicacion AS T\r\n" +
"    ) AS T1");
        }

        /// <summary>
        /// Builds the view for DireccionSet; here the store table and the entity type share the
        /// name Direccion, and 21 columns map to 21 positional constructor arguments in the
        /// Direccion property order.
        /// </summary>
        private System.Collections.Generic.KeyValuePair<string, string> GetView266()
        {
            // For example, the store column Codigo_Postal is read as Direccion_CodigoPostal in the
            // inner SELECT and passed as the fifth constructor argument, between Direccion_Ciudad
            // and Direccion_Estado. Moving that argument, or adding a table column without both an
            // alias here and a matching entity property, makes this text disagree with the model.
            // Every row of the Direccion table is returned, with no filter on Borrado.
            return new System.Collections.Generic.KeyValuePair<string, string>("MileLioEntities.DireccionSet", "\r\n" +
"    SELECT VALUE -- Constructing DireccionSet\r\n" +
"        [MileLioModel.Direccion](T1.Direccion_IDDireccion, T1.Direccion_Apartamento, T1.Direccion_Calle," +
" T1.Direccion_Ciudad, T1.Direccion_CodigoPostal, T1.Direccion_Estado, T1.Direccion_Localidad, T1.Direc" +
"cion_Numero, T1.Direccion_Pais, T1.Direccion_UsrCreacion, T1.Direccion_FechaCreacion, T1.Direccion_Usr" +
"Modificacion, T1.Direccion_FechaModificacion, T1.Direccion_Dato1, T1.Direccion_Dato2, T1.Direccion_Dat" +
"o3, T1.Direccion_Dato4, T1.Direccion_Dato5, T1.Direccion_Dato6, T1.Direccion_RowVersion, T1.Direccion_B" +
"orrado)\r\n" +
"    FROM (\r\n" +
"        SELECT \r\n" +
"            T.ID_Direccion AS Direccion_IDDireccion, \r\n" +
"            T.Apartamento AS Direccion_Apartamento, \r\n" +
"            T.Calle AS Direccion_Calle, \r\n" +
"            T.Ciudad AS Direccion_Ciudad, \r\n" +
"            T.Codigo_Postal AS Direccion_CodigoPostal, \r\n" +
"            T.Estado AS Direccion_Estado, \r\n" +
"            T.Localidad AS Direccion_Localidad, \r\n" +
"            T.Numero AS Direccion_Numero, \r\n" +
"            T.Pais AS Direccion_Pais, \r\n" +
"            T.Usr_Creacion AS Direccion_UsrCreacion, \r\n" +
"            T.Fecha_Creacion AS Direccion_FechaCreacion, \r\n" +
"            T.Usr_Modificacion AS Direccion_UsrModificacion, \r\n" +
"            T.Fecha_Modificacion AS Direccion_FechaModificacion, \r\n" +
"            T.Dato1 AS Direccion_Dato1, \r\n" +
"            T.Dato2 AS Direccion_Dato2, \r\n" +
"            T.Dato3 AS Direccion_Dato3, \r\n" +
"            T.Dato4 AS Direccion_Dato4, \r\n" +
"            T.Dato5 AS Direccion_Dato5, \r\n" +
"            T.Dato6 AS Direccion_Dato6, \r\n" +
"            T.Row_Version AS Direccion_RowVersion, \r\n" +
"            T.Borrado AS Direccion_Borrado, \r\n" +
"            True AS _from0\r\n" +
"        FROM MileLioModelStoreContainer.Direccion AS T\r\n" +
"    ) AS T1");
        }
    }
}
