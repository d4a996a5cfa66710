using System.Runtime.CompilerServices;

// The tests call BackUpManager, DatabaseManager and the migrations, which are internal.
[assembly: InternalsVisibleTo("Cimiratkitolto.Tests")]
