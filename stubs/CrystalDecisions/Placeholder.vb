' Stand-in placeholder for CrystalDecisions (see README): filled from the callers in src/.
