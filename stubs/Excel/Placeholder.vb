' Stand-in placeholder for Excel (see README): filled from the callers in src/.
