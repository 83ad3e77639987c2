' Stand-in placeholder for LanreNixResources (see README): filled from the callers in src/.
