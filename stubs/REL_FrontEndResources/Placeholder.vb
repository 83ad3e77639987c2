' Stand-in placeholder for REL_FrontEndResources (see README): filled from the callers in src/.
