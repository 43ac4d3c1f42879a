// The namespace that CloudBoxProvider.cs imports; no type of it is used there.
namespace ra.business.cloudbox.Logic.helper { }
