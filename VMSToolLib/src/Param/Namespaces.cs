// Namespaces named by using lines (Param/PrettyInfo.cs) that hold no type.
namespace VMSToolLib.CSV { }
namespace VMSToolLib.VMSType { }
