' Stand-in placeholder for HelperStreamExtensionLibrary (see README): filled from the callers in src/.
