// The wrapper imports these namespaces but uses nothing from them; declaring them lets the
// imports resolve.
namespace MinoLix.SecureMe.Base { }
namespace MinoLix.SecureMe.Base.Exceptions { }
namespace MinoLix.SecureMe.Forms { }
namespace MinoLix.SecureMe.Utils { }
