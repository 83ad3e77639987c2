' Stand-in placeholder for R_Deployment (see README): filled from the callers in src/.
