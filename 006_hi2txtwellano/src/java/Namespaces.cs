// Namespaces that the files name in using lines and that hold no class of their own.
namespace hi2txt.javax.lang.model {
}

namespace hi2txt.wellano.hi2txt.filters {
}

namespace hi2txt.wellano.hi2txt.messages.operations {
}
