// The namespace Attributes that the interface files import; they use none of its members.
namespace Attributes
{
}
