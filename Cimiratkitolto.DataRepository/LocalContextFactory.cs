/*
 * Creates a LocalDataContext over a connection to the given file, made through the registered
 * System.Data.SQLite ADO.NET provider factory.
 */
using System;
using System.Data.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
	class LocalContextFactory : IDbContextFactory
	{
		public ContextBase CreateContext(string pFileName)
		{
			DbConnection conn = DbProviderFactories.GetFactory("System.Data.SQLite").CreateConnection();
			conn.ConnectionString = String.Format("Data Source={0}", pFileName);  
	
			return new LocalDataContext(conn);
		}
	}
}
