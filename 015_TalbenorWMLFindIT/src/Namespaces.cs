// Namespaces that the usings of ConstraintService, ConstraintTemplate and Page name and nothing
// fills: the Oracle commands stand in Commands.
namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Commands.Oracle
{
}

namespace Talbenor.WML.FindIT.ConstraintServiceDefinition.Constraints
{
}

namespace Talbenor.WML.FindIT.Extensions
{
}
