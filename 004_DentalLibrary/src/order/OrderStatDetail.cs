using System;



namespace DentalLibrary.order
{
    /**
                     * 统计单
                     */
    public class OrderStatDetail
    {
        /// <summary>
        /// Fields start as "" and as empty arrays, so the getters return non-null values unless a
        /// setter receives null.
        /// </summary>
        private  String area = "";
        private  String hospital = "";
        private  String doctor = "";
        private double[] productsprice = new  double[0];
		private int[] productsCount = new int[0];
		
		/**
		 * @return the area
		 */
		public  String getArea() {
			return area;
		}
		/**
		 * @param area the area to set
		 */
		public  void setArea(String area) {
			this.area = area;
		}
		/**
		 * @return the hospital
		 */
		public  String getHospital() {
			return hospital;
		}
		/**
		 * @param hospital the hospital to set
		 */
		public  void setHospital(String hospital) {
			this.hospital = hospital;
		}
		/**
		 * @return the doctor
		 */
		public  String getDoctor() {
			return doctor;
		}
		/**
		 * @param doctor the doctor to set
		 */
		public  void setDoctor(String doctor) {
			this.doctor = doctor;
		}


        public int[]  getProductsCount() {
			return productsCount;
		}
        /// <summary>
        /// Both array setters keep the caller's array itself, so later changes to that array show
        /// through the getters.
        /// </summary>
        public  void setProductsCount(int[] productsCount) {
			this.productsCount = productsCount;
		}
		public  double[] getProductsPrice() {
			return productsprice;
		}
		public  void setProductsPrice(double[] productsprice) {
			this.productsprice = productsprice;
		}

    }
}
