using System.Runtime.CompilerServices;

// The tests reach the component's internal classes.
[assembly: InternalsVisibleTo("SecureMe.Tests")]
