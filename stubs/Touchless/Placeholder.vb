' Stand-in placeholder for Touchless (see README): filled from the callers in src/.
