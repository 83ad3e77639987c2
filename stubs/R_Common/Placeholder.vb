' Stand-in placeholder for R_Common (see README): filled from the callers in src/.
