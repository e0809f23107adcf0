/*
 * Exposes one static psm_DataBase_contruction field as process-wide shared state.
 */
namespace milania
{
    public static class Global
    {
        public static psm_DataBase_contruction PS_DB_CS;
    }
 
    
}
